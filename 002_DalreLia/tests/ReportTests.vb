Imports System.Globalization
Imports System.Reflection
Imports DalreLia.Database

' Drives the Reports menu handlers of frmMain as the program runs them, on an in-memory stocktake.
<Collection("WinForms")>
Public Class ReportTests
    Implements IDisposable

    Private Const Flags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static
    Private ReadOnly m_sStocktake As New StStocktake
    Private ReadOnly m_lstSaved As New List(Of Tuple(Of FieldInfo, Object))
    Private ReadOnly m_strSettingsPath As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString)
    Private m_strMessage As String

    ' Sets a shared field for this test; Dispose puts the old value back.
    Private Sub Swap(tType As Type, strName As String, objValue As Object)
        Dim fi = tType.GetField(strName, Flags)
        m_lstSaved.Add(Tuple.Create(fi, fi.GetValue(Nothing)))
        fi.SetValue(Nothing, objValue)
    End Sub

    ' Items (ID, code, price, freeze): A counted 3 in bay 10 and 4 in bay 2; B 5 in B1; C never
    ' counted; D 1 in bay 2; E scanned 3 and adjusted -3 in bay 2; F frozen at 0, never counted.
    Public Sub New()
        ' Settings of the test's own, in a folder of its own: no report run touches the machine's
        ' settings file.
        Swap(GetType(clsSettings), "ms_strSettingsPath", m_strSettingsPath)
        Swap(GetType(modMain), "Settings", New clsSettings)
        Dim gID = m_sStocktake.StocktakeID
        Swap(GetType(Database.Database), "ms_rblStStockItem", New RecordBindingList(Of StStockItem)({
            New StStockItem(1, gID, "A", "a", 2.5D, False, 10), New StStockItem(2, gID, "B", "b", 1D, True, 5),
            New StStockItem(3, gID, "C", "c", 4D, False, 4), New StStockItem(4, gID, "D", "d", 20D, False, 2),
            New StStockItem(5, gID, "E", "e", 1D, False, 3), New StStockItem(6, gID, "F", "f", 1D, False, 0)}))
        Swap(GetType(Database.Database), "ms_rblStStockLevel", New RecordBindingList(Of StStockLevel)(
            {(1, "10", 3), (1, "2", 4), (2, "B1", 5), (4, "2", 1), (5, "2", 3), (5, "2", -3)}.Select(
                Function(t) New StStockLevel(Guid.NewGuid, "u", t.Item1, t.Item2, Date.UtcNow, t.Item3, t.Item3 < 0))))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_lstSaved.ForEach(Sub(t) t.Item1.SetValue(Nothing, t.Item2))
        If Directory.Exists(m_strSettingsPath) Then Directory.Delete(m_strSettingsPath, True)
    End Sub

    ' Runs a modal action while a timer answers the dialogs it opens: fills in and accepts the
    ' variance filter, closes message boxes (keeping the text, held by Mono's MessageBoxForm in
    ' msgbox_text) and returns the data of the report on show.
    Private Function Drive(actModal As Action, Optional intCount As Integer = 0, Optional decValue As Decimal = 0D) As DataTable
        Dim datData As DataTable = Nothing
        Using tmr As New Timer With {.Interval = 20}
            AddHandler tmr.Tick,
                Sub()
                    Dim afrm = Application.OpenForms.Cast(Of Form).ToArray
                    For Each frm In afrm.Where(Function(f) Not (TypeOf f Is frmMain OrElse TypeOf f Is frmReport OrElse TypeOf f Is frmVarianceFilter))
                        m_strMessage = CStr(If(frm.GetType.GetField("msgbox_text", Flags)?.GetValue(frm), frm.Text))
                        frm.Close()
                        Return
                    Next
                    For Each frm In afrm.OfType(Of frmVarianceFilter)
                        frm.VarianceCount = intCount
                        frm.VarianceValue = decValue
                        frm.DialogResult = DialogResult.OK
                    Next
                    For Each frm In afrm.OfType(Of frmReport).Where(Function(f) f.Visible)
                        datData = frm.ReportData.Copy
                        frm.Close()
                    Next
                End Sub
            tmr.Start()
            actModal()
        End Using
        Return datData
    End Function

    ' Calls a menu handler on a frmMain whose active stocktake is the test one; returns the listed
    ' columns of each report row as "a:b", rows joined by ",".
    Private Function Report(strHandler As String, astrColumns As String(), Optional intCount As Integer = 0, Optional decValue As Decimal = 0D) As String
        Using frm As New frmMain
            GetType(frmMain).GetField("m_sStocktake", Flags).SetValue(frm, m_sStocktake)
            Dim datData = Drive(Sub() GetType(frmMain).GetMethod(strHandler, Flags).Invoke(frm, {frm, EventArgs.Empty}), intCount, decValue)
            Assert.True(datData IsNot Nothing, m_strMessage)
            Return String.Join(",", datData.Rows.Cast(Of DataRow).Select(Function(r) String.Join(":", astrColumns.Select(Function(c) Convert.ToString(r(c), CultureInfo.InvariantCulture)))))
        End Using
    End Function

    <Fact>
    Public Sub StockLevelReportsSumPerItemDropUncountedAndOrderLocations()
        Assert.Equal("A:7,B:5,D:1,E:0", Report("mnuReportsStockLevelsItem_Click", {"Code", "Count"}))
        ' Bays by ItemLocationComparer (numbers by value, then text), items by ID within a bay.
        Assert.Equal("2:A:4,2:D:1,2:E:3,2:E:-3,10:A:3,B1:B:5", Report("mnuReportsStockLevelsLocationItem_Click", {"Location", "Code", "Count"}))
        Assert.Equal("A:10,A:2,B:B1,D:2,E:2,E:2", Report("mnuReportsStockLevelsItemLocation_Click", {"Code", "Location"}))
    End Sub

    <Fact>
    Public Sub CountedBaysCountDistinctItemsAndValuePerBay()
        Assert.Equal("2:3:30.0,10:1:7.5,B1:1:5", Report("mnuReportsCountedBays_Click", {"Location", "ItemCount", "Price"}))
    End Sub

    <Fact>
    Public Sub VarianceReportsFilterCountedItemsByThresholds()
        Dim astrColumns = {"Code", "Location", "Count", "VarianceCount", "VarianceValue", "AbsoluteVarianceCount", "AbsoluteVarianceValue"}
        Assert.Equal("A:L10: 3, L2: 4:7:-3:-7.5:3:7.5,B:LB1: 5:5:0:0:0:0,D:L2: 1:1:-1:-20:1:20,E:L2: 0:0:-3:-3:3:3",
                     Report("mnuReportsStockVarianceCode_Click", astrColumns))
        Assert.Equal("A,E", Report("mnuReportsStockVarianceCount_Click", {"Code"}, intCount:=3))
        Assert.Equal("D", Report("mnuReportsStockVarianceValue_Click", {"Code"}, decValue:=10D))
    End Sub

    <Fact>
    Public Sub ZeroCountListsFrozenItemsWhoseCountsTotalZero()
        Assert.Equal("C:0:-4:-16:4:16,E:0:-3:-3:3:3",
                     Report("mnuReportsZeroCount_Click", {"Code", "Count", "VarianceCount", "VarianceValue", "AbsoluteVarianceCount", "AbsoluteVarianceValue"}))
    End Sub

    <Fact>
    Public Sub ReportNamingAFieldTheTableLacksFailsToView()
        Dim strFile = Path.GetTempFileName
        File.WriteAllText(strFile, "Broken" & vbLf & "Code" & vbTab & "Code" & vbLf & "Bay" & vbTab & "Bay" & vbLf)
        Try
            Using frm As New frmReport With {.ReportFile = strFile, .ReportData = New StockReportItem.StockItemsDataTable}
                Assert.Null(Drive(Sub() frm.ShowDialog()))
            End Using
            Assert.StartsWith("Failed to view report.", m_strMessage)
            Assert.Contains("Bay", m_strMessage)
        Finally
            File.Delete(strFile)
        End Try
    End Sub

End Class
