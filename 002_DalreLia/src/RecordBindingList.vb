' Tracks removed records: each item taken out by RemoveAt, Remove, RemoveWhere or Clear is
' appended to RemovedItems before the base list drops it. Additions go through the base Add and
' are not tracked.
Imports System.ComponentModel

Public Class RecordBindingList(Of T)
    Inherits BindingList(Of T)

    ''' <summary>
    ''' Never cleared here, so it grows with every removal and may hold duplicates.
    ''' </summary>
    Public ReadOnly Property RemovedItems As New List(Of T)

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal collection As IEnumerable(Of T))
        MyBase.New()
        For Each item As T In collection
            MyBase.Add(item)
        Next
    End Sub

    ''' <summary>
    ''' Split(2, 3) on six items returns items 2 to 4 as a new, separate list.
    ''' </summary>
    Public Function Split(ByVal intStartIndex As Integer, ByVal intMaxCount As Integer) As RecordBindingList(Of T)
        Return New RecordBindingList(Of T)(Me.Skip(intStartIndex).Take(intMaxCount))
    End Function
    Public Shadows Sub AddRange(ByVal items As IEnumerable(Of T))
        For Each item As T In items
            MyBase.Add(item)
        Next
    End Sub
    Public Sub AddRangeList(ByVal lstItems As List(Of T))
        For Each item As T In lstItems
            MyBase.Add(item)
        Next
    End Sub

    Public Sub RemoveWhere(ByVal pPredicate As Predicate(Of T))
        Dim intCounter As Integer
        ' The counter advances only when the item stays, because RemoveAt shifts the next item
        ' into the same index.
        While (intCounter < Me.Count)
            If (pPredicate.Invoke(MyBase.Item(intCounter))) Then
                Me.RemoveAt(intCounter)
            Else
                intCounter += 1
            End If
        End While
    End Sub
    Protected Overrides Sub ClearItems()
        For Each item As T In Me
            RemovedItems.Add(item)
        Next
        MyBase.ClearItems()
    End Sub

    Protected Overrides Sub RemoveItem(ByVal index As Integer)
        RemovedItems.Add(MyBase.Item(index))
        MyBase.RemoveItem(index)
    End Sub
End Class
