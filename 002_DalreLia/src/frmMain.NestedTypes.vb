' Holds private helper types nested inside frmMain for product display, stock-count variance
' figures and location ordering. DisplayProduct takes a point-in-time copy of an SmProduct's
' pricing and flag values and adds a barcode list that starts empty. VarianceData is a plain value
' record whose figures are all supplied by the caller. ItemLocationComparer orders location
' strings so that purely numeric ones sort by numeric value ahead of all others.
Imports Valtatia.RetailMobility.LabelLayout
Imports System.IO.File
Imports DalreLia.Database.StPrint
Imports Valtatia.Extensions
Imports System.Net.Mail
Imports System.ComponentModel
Imports Microsoft.VisualBasic.FileIO
Imports DalreLia.Database
Imports System.Data.SqlClient
Imports Infragistics.Win.UltraWinGrid
Imports Valtatia.Printing

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Read-only view over one product; callers can only add to or change its barcode list.
    ''' </summary>
    Private Class DisplayProduct

        ''' <summary>
        ''' Each value is read from the product once here, so later changes to pProduct do not show
        ''' up in this object; Barcodes is not filled from the product.
        ''' </summary>
        Public Sub New(ByVal pProduct As SmProduct)

            _ProductCode = pProduct.ProductCode
            _Description = pProduct.Description
            _Price = pProduct.StandardPrice
            _Condition = pProduct.Condition
            _PriceFlag = pProduct.PriceFlag
            _CurrentPrice = pProduct.CurrentPrice
            _PromoEndDate = pProduct.PromoEndDate
            _InfoFlags = pProduct.InfoFlags

        End Sub

        Private _ProductCode As String
        Public ReadOnly Property ProductCode() As String
            Get
                Return _ProductCode
            End Get
        End Property

        Private _Description As String
        Public ReadOnly Property Description() As String
            Get
                Return _Description
            End Get
        End Property

        Private _Price As Decimal
        Public ReadOnly Property Price() As Decimal
            Get
                Return _Price
            End Get
        End Property

        Private _Condition As String
        Public ReadOnly Property Condition() As String
            Get
                Return _Condition
            End Get
        End Property

        Private _PriceFlag As String
        Public ReadOnly Property PriceFlag() As String
            Get
                Return _PriceFlag
            End Get
        End Property

        ''' <summary>
        ''' Nullable so a product with no current price can be represented separately from a price
        ''' of zero.
        ''' </summary>
        Private _CurrentPrice As System.Nullable(Of Decimal)
        Public ReadOnly Property CurrentPrice() As System.Nullable(Of Decimal)
            Get
                Return _CurrentPrice
            End Get
        End Property

        ''' <summary>
        ''' Nothing when the product has no promotion end date.
        ''' </summary>
        Private _PromoEndDate As System.Nullable(Of Date)
        Public ReadOnly Property PromoEndDate() As System.Nullable(Of Date)
            Get
                Return _PromoEndDate
            End Get
        End Property

        Private _InfoFlags As String
        Public ReadOnly Property InfoFlags() As String
            Get
                Return _InfoFlags
            End Get
        End Property

        ''' <summary>
        ''' The property returns the list itself, so callers fill it through the getter even though
        ''' the property is ReadOnly.
        ''' </summary>
        Private _Barcodes As New List(Of String)
        Public ReadOnly Property Barcodes() As List(Of String)
            Get
                Return _Barcodes
            End Get
        End Property

    End Class

    ''' <summary>
    ''' As a Structure it is copied on assignment, so editing an element taken from a collection
    ''' changes only the copy until it is stored back.
    ''' </summary>
    Private Structure VarianceData

        Public Sub New(ByVal intItemID As Integer, ByVal strCode As String, ByVal strDescription As String, ByVal decPrice As Decimal, ByVal blnIsPromotion As Boolean, ByVal intFreezeQuantity As Integer, ByVal intCount As Integer, ByVal strLocation As String, ByVal intVarianceCount As Integer, ByVal decVarianceValue As Decimal, ByVal intAbsoluteVarianceCount As Integer, ByVal decAbsoluteVarianceValue As Decimal)

            Me.ItemID = intItemID
            Me.Code = strCode
            Me.Description = strDescription
            Me.Price = decPrice
            Me.IsPromotion = blnIsPromotion
            Me.FreezeQuantity = intFreezeQuantity
            Me.Count = intCount
            Me.Location = strLocation
            Me.VarianceCount = intVarianceCount
            Me.VarianceValue = decVarianceValue
            Me.AbsoluteVarianceCount = intAbsoluteVarianceCount
            Me.AbsoluteVarianceValue = decAbsoluteVarianceValue

        End Sub

        Public ItemID As Integer
        Public Code As String
        Public Description As String
        Public Price As Decimal
        Public IsPromotion As Boolean
        Public FreezeQuantity As Integer
        Public Count As Integer
        Public Location As String
        Public VarianceCount As Integer
        Public VarianceValue As Decimal

        ''' <summary>
        ''' The constructor does not derive these from VarianceCount and VarianceValue; the caller
        ''' supplies both the signed and the absolute figures.
        ''' </summary>
        Public AbsoluteVarianceCount As Integer
        Public AbsoluteVarianceValue As Decimal

    End Structure

    Private Class ItemLocationComparer
        Inherits Comparer(Of String)

        ''' <summary>
        ''' Numeric strings come first in numeric order, then the rest in string order, e.g. "2",
        ''' "10", "A1", "B".
        ''' </summary>
        Public Overrides Function Compare(ByVal x As String, ByVal y As String) As Integer

            Dim intX As Integer
            ' TryParse accepts only whole integers, so "" and "1A" count as non-numeric.
            Dim blnXIntParse As Boolean = Integer.TryParse(x, intX)

            Dim intY As Integer
            Dim blnYIntParse As Boolean = Integer.TryParse(y, intY)

            If blnXIntParse = True AndAlso blnYIntParse = True Then

                ' Plain string order would put "10" before "2"; "007" and "7" compare as equal
                ' here.
                Return intX.CompareTo(intY)

            ElseIf blnXIntParse = True AndAlso blnYIntParse = False Then

                ' A numeric location always sorts before a non-numeric one, e.g. "5" before "A1".
                Return -1

            ElseIf blnXIntParse = False AndAlso blnYIntParse = True Then

                Return 1

            End If

            ' Reached only when neither value parses as an integer, so both fall back to
            ' culture-aware string order.
            Return x.CompareTo(y)

        End Function

    End Class

End Class
