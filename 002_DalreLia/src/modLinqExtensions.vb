''' <summary>
''' Extension that totals item counts per location and joins them into one string; for example,
''' items (1,3), (1,2) and (2,5) give "L1: 5, L2: 5".
''' </summary>
Module modLinqExtensions

    <Runtime.CompilerServices.Extension> Public Function LocationCounts(islStockLevels As IEnumerable(Of Object)) As String
        Dim dctLocations As New Dictionary(Of String, Integer)
        For Each objLocation As Object In islStockLevels
            ' Location and Count are read by late binding, so each item must expose both members
            ' at run time.
            If dctLocations.ContainsKey(objLocation.Location) Then
                dctLocations(objLocation.Location) += objLocation.Count
            Else
                dctLocations.Add(objLocation.Location, objLocation.Count)
            End If
        Next

        Dim lstLocations As New List(Of String)
        For Each kpLocation As KeyValuePair(Of String, Integer) In dctLocations
            lstLocations.Add("L" & kpLocation.Key & ": " & CStr(kpLocation.Value))
        Next

        Return String.Join(", ", lstLocations.ToArray)
    End Function
End Module
