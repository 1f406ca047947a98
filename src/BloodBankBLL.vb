''' <summary>
''' Blood bank business layer. It reads the bank's data from the DataSet file
''' App_Data/BloodBank.xml: the tables BagStatus, Components and Bags.
''' </summary>
Public Class BloodBankBLL

    Private Function ReadData() As DataSet
        Dim ds As New DataSet
        ds.ReadXml(Web.Hosting.HostingEnvironment.MapPath("~/App_Data/BloodBank.xml"))
        Return ds
    End Function

    Private Function ComponentName(ByVal ds As DataSet, ByVal strCode As String) As String
        For Each dr As DataRow In ds.Tables("Components").Rows
            If dr("COMPNTCODE") = strCode Then Return dr("COMPNTNAME")
        Next
        Return ""
    End Function

    ''' <summary>
    ''' The bag statuses of the hospital: text BAGTYPES, code IDCODE.
    ''' </summary>
    Public Function BagTypesAccordingToStatus(ByVal strHoCode As String) As DataTable
        Dim dtStatus As DataTable = ReadData().Tables("BagStatus")
        Dim dt As DataTable = dtStatus.Clone
        For Each dr As DataRow In dtStatus.Rows
            If dr("HOCODE") = strHoCode Then dt.ImportRow(dr)
        Next
        Return dt
    End Function

    ''' <summary>
    ''' The blood components: COMPNTNAME and COMPNTCODE.
    ''' </summary>
    Public Function GetBloodComponents() As DataTable
        Return ReadData().Tables("Components")
    End Function

    ''' <summary>
    ''' The hospital's bags of a status, of one component or, with an empty code, of all.
    ''' "Discarded Items" gives the bags discarded in the period. A status whose text has "ready"
    ''' or "partial" in it gives its bags whatever the dates; any other gives its bags stocked in
    ''' the period. The period takes in the whole of the To day.
    ''' </summary>
    Public Function GetBagsDetailsWithStatus(ByVal strStatusText As String, ByVal strStatusValue As String, ByVal strComponentCode As String,
                                             ByVal dtFrom As DateTime, ByVal dtTo As DateTime, ByVal strHoCode As String) As DataTable
        Dim ds As DataSet = ReadData()
        Dim dt As New DataTable
        dt.Columns.Add("SlNo", GetType(Integer))
        dt.Columns.Add("BagNo")
        dt.Columns.Add("ComponentName")
        dt.Columns.Add("ComponentCode")
        dt.Columns.Add("StockedDate", GetType(DateTime))
        dt.Columns.Add("ExpiryDate", GetType(DateTime))
        dt.Columns.Add("BagStatus")
        dt.Columns.Add("Remarks")
        dt.Columns.Add("DiscardDate", GetType(DateTime))
        dt.Columns.Add("DiscardBy")
        Dim blnDiscarded As Boolean = strStatusText = "Discarded Items"
        Dim blnAnyDate As Boolean = strStatusText.ToLower.Contains("ready") OrElse strStatusText.ToLower.Contains("partial")
        For Each dr As DataRow In ds.Tables("Bags").Rows
            If dr("HOCODE") <> strHoCode Then Continue For
            If strComponentCode <> "" AndAlso dr("COMPNTCODE") <> strComponentCode Then Continue For
            Dim objDate As Object = dr("STOCKEDDATE")
            If blnDiscarded Then
                objDate = dr("DISCARDDATE")
                If IsDBNull(objDate) Then Continue For
            ElseIf dr("STATUSCODE").ToString <> strStatusValue Then
                Continue For
            End If
            If Not blnAnyDate AndAlso (objDate < dtFrom OrElse objDate >= dtTo.Date.AddDays(1)) Then Continue For
            dt.Rows.Add(dt.Rows.Count + 1, dr("BAGNO"), ComponentName(ds, dr("COMPNTCODE")), dr("COMPNTCODE"), dr("STOCKEDDATE"),
                        dr("EXPIRYDATE"), strStatusText, dr("REMARKS"), dr("DISCARDDATE"), dr("DISCARDBY"))
        Next
        Return dt
    End Function

    ''' <summary>
    ''' The hospital's component bags separated from a whole blood bag.
    ''' </summary>
    Public Function GetWholeBloodSubComponents(ByVal strWholeBloodBagNo As String, ByVal strHoCode As String) As DataTable
        Dim ds As DataSet = ReadData()
        Dim dt As New DataTable
        dt.Columns.Add("SlNo", GetType(Integer))
        dt.Columns.Add("WholeBloodBag")
        dt.Columns.Add("BagNO")
        dt.Columns.Add("Component")
        dt.Columns.Add("Volume", GetType(Integer))
        dt.Columns.Add("ExpiryDate", GetType(DateTime))
        For Each dr As DataRow In ds.Tables("Bags").Rows
            If dr("HOCODE") = strHoCode AndAlso dr("WHOLEBLOODBAG").ToString = strWholeBloodBagNo Then
                dt.Rows.Add(dt.Rows.Count + 1, strWholeBloodBagNo, dr("BAGNO"), ComponentName(ds, dr("COMPNTCODE")), dr("VOLUME"), dr("EXPIRYDATE"))
            End If
        Next
        Return dt
    End Function
End Class
