Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls


Partial Public Class IP_IpPackageBilling
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shows one inpatient's admission and applied packages, then lets the user review the
    ''' package's billed items and save which ones are included in the package. The flow starts in
    ''' btnGetPatient_Click: it screens the patient with CheckBlockPatient, fills the admission
    ''' fields and stores the admission number in hidIpno. Later calls read that value: BindPackage
    ''' lists the applied packages, and LoadTransactionData fills six section repeaters that are
    ''' keyed by transaction type and writes the combined total into hidTotAmount. btSave_Click
    ''' reads the repeater rows back, sends the included rows to IpDischargeBillBLL along with that
    ''' total, and then clears the package state. Handlers can use _genFun because Page_Load creates
    ''' it on each request before any postback event runs.
    ''' </summary>
    Private _genFun As GenFunction
    ''' <summary>
    ''' Number of decimal places that btSave_Click uses when it rounds hidTotAmount into
    ''' TotalAmount.
    ''' </summary>
    Public decCount As Integer

    ''' <summary>
    ''' btClear_Click sets this to "N". No other code in this page reads or writes it.
    ''' </summary>
    Protected WithEvents hdnMaxView As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtPatientID As HtmlInputText
    Protected WithEvents txtSalutation As HtmlInputText
    Protected WithEvents txtName As HtmlInputText
    Protected WithEvents txtAddress1 As HtmlInputText
    Protected WithEvents txtAddress2 As HtmlInputText
    Protected WithEvents txtAddress3 As HtmlInputText
    Protected WithEvents txtAddress4 As HtmlInputText
    Protected WithEvents txtAge As HtmlInputText
    Protected WithEvents txtDocAdmitted As HtmlInputText
    Protected WithEvents txtIpno As HtmlInputText
    ''' <summary>
    ''' Admission number kept between postbacks. btnGetPatient_Click sets it, and BindPackage,
    ''' LoadTransactionData and btSave_Click read it, so none of those can find this patient's data
    ''' until a patient has been fetched.
    ''' </summary>
    Protected WithEvents hidIpno As HtmlInputHidden
    Protected WithEvents hidInsslno As HtmlInputHidden
    Protected WithEvents hidCopaybased As HtmlInputHidden
    ''' <summary>
    ''' Combined amount of all six sections. LoadTransactionData writes it and btSave_Click reads it
    ''' back as the package bill total.
    ''' </summary>
    Protected WithEvents hidTotAmount As HtmlInputHidden
    Protected WithEvents hidReason As HtmlInputHidden
    Protected WithEvents txtAdmissionDate As HtmlInputText
    Protected WithEvents txtBed As HtmlInputText
    Protected WithEvents txtRoomCategory As HtmlInputText
    Protected WithEvents txtPackname As HtmlInputText
    ''' <summary>
    ''' Code of the selected package. It is a server HiddenField, while the other hidden inputs are
    ''' HtmlInputHidden. LoadTransactionData and the save call read it, and the clear paths reset
    ''' it.
    ''' </summary>
    Protected WithEvents hidPkcode As HiddenField
    Protected WithEvents txtAmount As HtmlInputText
    Protected WithEvents hidTotAppamount As HtmlInputHidden
    Protected WithEvents txtStdate As HtmlInputText
    Protected WithEvents txtDuration As HtmlInputText
    Protected WithEvents txtEndDate As HtmlInputText
    Protected WithEvents txtAppAmount As HtmlInputText
    Protected WithEvents rptPackage As Repeater
    ''' <summary>
    ''' Read while rows are bound. When it is checked, each section handler hides the rows whose
    ''' include box is already ticked.
    ''' </summary>
    Protected WithEvents chkExludedItem As HtmlInputCheckBox
    ''' <summary>
    ''' Detail code that btnGetDetails_Click passes to LoadTransactionData.
    ''' </summary>
    Protected WithEvents hidDetcode As HtmlInputHidden
    'Room Details
    Protected WithEvents rptRomDetl As Repeater
    ''' <summary>
    ''' Each section has a pair of containers. The BillMain control wraps the section and the
    ''' BillTot control shows its total line. BindSection shows both, and the clear paths hide them
    ''' again.
    ''' </summary>
    Protected WithEvents BillTotRom As HtmlGenericControl
    Protected WithEvents BillMainRom As HtmlGenericControl
    'Service Details
    Protected WithEvents rptSvcDetl As Repeater
    Protected WithEvents BillTotSvc As HtmlGenericControl
    Protected WithEvents BillMainSvc As HtmlGenericControl
    'Visit Details
    Protected WithEvents rptVstDetl As Repeater
    Protected WithEvents BillTotVst As HtmlGenericControl
    Protected WithEvents BillMainVst As HtmlGenericControl
    'Bill Details
    Protected WithEvents rptBillDetl As Repeater
    Protected WithEvents BillTotBill As HtmlGenericControl
    Protected WithEvents BillMainBill As HtmlGenericControl
    'Physio Details
    Protected WithEvents rptPhbDetl As Repeater
    Protected WithEvents BillTotPhb As HtmlGenericControl
    Protected WithEvents BillMainPhb As HtmlGenericControl
    'Surgeon Details 
    Protected WithEvents rptSurDetl As Repeater
    Protected WithEvents BillTotSur As HtmlGenericControl
    Protected WithEvents BillMainSur As HtmlGenericControl

    ''' <summary>
    ''' A new page object is built for every request, so the helper must be created again on each
    ''' load. It has to exist before any handler below logs or runs a script.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        _genFun = New GenFunction
    End Sub

    ''' <summary>
    ''' Loads the first admission row for the typed patient ID into the header fields, then lists
    ''' that admission's applied packages.
    ''' </summary>
    Protected Sub btnGetPatient_Click(sender As Object, e As EventArgs)
        Try
            ' A patient with a linked message, or a failed check, stops here. CheckBlockPatient
            ' has already shown the warning or logged the error.
            If Not CheckBlockPatient(txtPatientID.Value) Then Exit Sub
            Dim dischargeBillBLL = New IpDischargeBillBLL()
            Dim Admission As DataTable = dischargeBillBLL.GetPatientAdmission(txtPatientID.Value)
            ' An empty result leaves the earlier fields as they were and only shows an alert.
            If Admission.Rows.Count = 0 Then
                setalert("No admission found for this patient ID")
                Exit Sub
            End If
            ' When more than one admission comes back, only the first row is used.
            Dim Row As DataRow = Admission.Rows(0)
            txtSalutation.Value = Row("salutation").ToString
            txtName.Value = Row("name").ToString
            txtAddress1.Value = Row("address1").ToString
            txtAddress2.Value = Row("address2").ToString
            txtAddress3.Value = Row("address3").ToString
            txtAddress4.Value = Row("address4").ToString
            txtAge.Value = Row("age").ToString
            txtBed.Value = Row("bed").ToString
            txtDocAdmitted.Value = Row("docadmitted").ToString
            txtRoomCategory.Value = Row("roomcategory").ToString
            txtAdmissionDate.Value = Row("admitdt").ToString
            hidInsslno.Value = Row("insslno").ToString
            hidCopaybased.Value = Row("copaybased").ToString
            ' The hidden copy is the one that later server calls read. txtIpno is only the visible
            ' copy.
            hidIpno.Value = Row("ipno").ToString
            txtIpno.Value = Row("ipno").ToString
            ' Must run after hidIpno is set, because BindPackage queries by that value.
            Me.BindPackage()
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Rebinds the applied-package list for the admission in hidIpno. It is called again after a
    ''' save so the list reflects the saved state.
    ''' </summary>
    Public Sub BindPackage()
        Dim dischargeBillBLL = New IpDischargeBillBLL()
        rptPackage.DataSource = dischargeBillBLL.GetAppliedPackages(hidIpno.Value)
        rptPackage.DataBind()
    End Sub

    ''' <summary>
    ''' Fetches every bill item for the admission, the given detail code and the selected package in
    ''' one table. It then splits the table into the six sections by transtype. The sum of the six
    ''' section totals is stored for btSave_Click. For example, ROM 1000 and SVC 250.5 with nothing
    ''' in the other four sections stores "1250.5".
    ''' </summary>
    Public Sub LoadTransactionData(ByVal detcode As String)
        Dim dischargeBillBLL = New IpDischargeBillBLL()
        Dim Items As DataTable = dischargeBillBLL.GetPackageBillItems(hidIpno.Value, detcode, hidPkcode.Value)
        ' All six sections are always bound and shown, even those with no matching rows, and each
        ' of those contributes 0 to the total.
        Dim Total As Double = BindSection(Items, "ROM", rptRomDetl, BillMainRom, BillTotRom) +
            BindSection(Items, "SVC", rptSvcDetl, BillMainSvc, BillTotSvc) +
            BindSection(Items, "VST", rptVstDetl, BillMainVst, BillTotVst) +
            BindSection(Items, "BIL", rptBillDetl, BillMainBill, BillTotBill) +
            BindSection(Items, "PHB", rptPhbDetl, BillMainPhb, BillTotPhb) +
            BindSection(Items, "SUR", rptSurDetl, BillMainSur, BillTotSur)
        hidTotAmount.Value = Total.ToString()
    End Sub

    'Binds one section's items and shows it with its total.
    Private Function BindSection(ByVal Items As DataTable, ByVal Transtype As String, ByVal rpt As Repeater, ByVal BillMain As HtmlGenericControl, ByVal BillTot As HtmlGenericControl) As Double
        ' Transtype always comes from the fixed codes in LoadTransactionData, so the quoted filter
        ' stays well formed.
        Dim Filter As String = "transtype = '" + Transtype + "'"
        ' CurrentRows keeps rows whose state is added, modified or unchanged, and leaves out
        ' deleted rows.
        rpt.DataSource = New DataView(Items, Filter, "", DataViewRowState.CurrentRows)
        rpt.DataBind()
        ' Compute returns DBNull when no row matches the filter, and the next line turns that into
        ' 0. For example, SVC amounts of 100.5 and 200 give 300.5, which is shown as "Total :
        ' 300.50".
        Dim Sum As Object = Items.Compute("SUM(amount)", Filter)
        Dim SectionTotal As Double = If(IsDBNull(Sum), 0, CDbl(Sum))
        BillTot.InnerText = "Total : " + FormatNumber(SectionTotal, 2)
        ' The containers are shown even when the section is empty, so an empty section shows a
        ' total of 0.00.
        BillMain.Style("display") = "block"
        BillTot.Style("display") = "block"
        Return SectionTotal
    End Function

    ''' <summary>
    ''' Returns True when no message row exists or its DESCR is empty. It returns False after
    ''' showing the message and clearing the form, and also returns False when the lookup throws.
    ''' </summary>
    Private Function CheckBlockPatient(ByVal PatientNo As String) As Boolean

        Dim MRDPatientLinkingBLL As New MRDPatientLinkingBLL
        Dim CheckLink As New DataTable
        Dim blMessage As String = ""

        Try
            ' Only the first returned row's DESCR is checked.
            CheckLink = MRDPatientLinkingBLL.CheckPatientMessage(PatientNo)

            If CheckLink.Rows.Count > 0 Then
                blMessage = CheckLink.Rows(0)("DESCR").ToString

                If blMessage <> "" Then
                    ' The message text is JavaScript-encoded because it is placed inside a quoted
                    ' script argument.
                    _genFun.RunScript(Me, "ShowError('Warning() ','" + HttpUtility.JavaScriptStringEncode(blMessage) + "');", False)
                    Me.txtPatientID.Value = ""
                    Me.txtPatientID.Focus()
                    ' Clears the patient and package fields, so no earlier patient's header
                    ' remains beside the warning.
                    ClearData()

                    Return False
                Else
                    Return True
                End If
            End If
            Return True
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            ' A failed lookup blocks the fetch too, but only writes to the log and shows no alert.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Resets the patient header, the package fields and the package list. It leaves the six
    ''' section repeaters, their containers and the insurance and copay hidden fields untouched,
    ''' which btClear_Click does reset.
    ''' </summary>
    Public Sub ClearData()
        Try
            txtPatientID.Value = ""
            txtPackname.Value = ""

            txtAddress1.Value = ""
            txtAddress2.Value = ""
            txtAddress3.Value = ""
            txtAddress4.Value = ""
            txtName.Value = ""
            txtAdmissionDate.Value = ""
            txtAge.Value = ""
            txtBed.Value = ""
            txtDocAdmitted.Value = ""
            txtEndDate.Value = ""
            txtIpno.Value = ""
            txtDuration.Value = ""
            txtRoomCategory.Value = ""
            txtSalutation.Value = ""
            hidIpno.Value = ""
            hidPkcode.Value = ""
            txtAppAmount.Value = ""
            rptPackage.DataSource = Nothing
            rptPackage.DataBind()
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the section items for the chosen package and the detail code held in hidDetcode.
    ''' </summary>
    Protected Sub btnGetDetails_Click(sender As Object, e As EventArgs)
        Try
            ' An empty package name means no package has been picked, so no items are loaded.
            If txtPackname.Value = "" Then
                setalert("Select any package from applied package list")
                Exit Sub
            End If
            Me.LoadTransactionData(hidDetcode.Value)
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the section items with an empty detail code and does not check whether a package is
    ''' selected.
    ''' </summary>
    Protected Sub btnGetPackDetl_Click(sender As Object, e As EventArgs)
        Try
            Me.LoadTransactionData("")
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Shows a warning through the page's ShowError script and always returns True. The message is
    ''' placed inside single quotes as it is, so it must not contain a quote.
    ''' </summary>
    Public Function setalert(ByVal msg As String) As Boolean
        _genFun.RunScript(Me, "ShowError('Warning','" + msg + "')", True)
        Return True
    End Function

    ''' <summary>
    ''' Gathers the rows to save from all six section repeaters and sends them in one call with the
    ''' reason, the package code, the total and the admission number. On success it clears the
    ''' package part of the form and relists the packages.
    ''' </summary>
    Protected Sub btSave_Click(sender As Object, e As EventArgs)
        Try
            ' Same guard as btnGetDetails_Click: a save needs a package to be chosen.
            If txtPackname.Value = "" Then
                setalert("Select any package from applied package list")
                Exit Sub
            End If

            Dim PackageBillList As List(Of PatientPackageBillDto)
            Dim PackageList As List(Of PatientPackageBillDto)
            PackageBillList = New List(Of PatientPackageBillDto)()
            PackageList = New List(Of PatientPackageBillDto)()

            Dim Ipno As String = hidIpno.Value
            Dim Reason As String = hidReason.Value
            ' TotalAmount is the total stored by LoadTransactionData, rounded to decCount places
            ' with digit grouping turned off. The result is then converted back to Double. An
            ' empty hidTotAmount, for example before any details were loaded, throws here, and the
            ' catch block reports "Failed to Save".
            Dim TotalAmount As Double = FormatNumber(hidTotAmount.Value, decCount, TriState.UseDefault, TriState.UseDefault, TriState.False)
            Dim Net As Double
            Dim TotalNet As Double

            ' Every room row is saved whether or not it has a tick, and only room rows carry
            ' occupancy and release data and the hospital code from session. The other five
            ' sections save a row only when its include box is checked.
            For n As Integer = 0 To rptRomDetl.Items.Count - 1
                Dim _PackageBilling As PatientPackageBillDto
                _PackageBilling = New PatientPackageBillDto()

                Dim Addrow = CType(rptRomDetl.Items(n).FindControl("hidAddrow"), HtmlInputHidden).Value
                Dim Billslno = CType(rptRomDetl.Items(n).FindControl("hidRmslno"), HtmlInputHidden).Value
                Dim Occupy = CType(rptRomDetl.Items(n).FindControl("hidOccupy"), HtmlInputHidden).Value
                Dim Pkcode = CType(rptRomDetl.Items(n).FindControl("hidRomPkcode"), HtmlInputHidden).Value

                Dim Occupdate As String = CType(rptRomDetl.Items(n).FindControl("hidOccupdate"), HtmlInputHidden).Value
                Dim OccupDatetime As DateTime
                ' The hidden date text is parsed with a day-first pattern on a 12-hour clock with
                ' an AM/PM marker, so the markup must write it in exactly that form.
                _genFun.ConvertToDate(Occupdate, OccupDatetime, "dd/MM/yyyy hh:mm:ss tt")

                Dim ReleaseDate As String = CType(rptRomDetl.Items(n).FindControl("hidReleasedate"), HtmlInputHidden).Value
                Dim ReleaseDatetime As DateTime
                _genFun.ConvertToDate(ReleaseDate, ReleaseDatetime, "dd/MM/yyyy hh:mm:ss tt")

                Dim ReleaseType As String = CType(rptRomDetl.Items(n).FindControl("hidReleasetype"), HtmlInputHidden).Value
                _PackageBilling.Billslno = Billslno
                _PackageBilling.Occupby = Occupy
                _PackageBilling.Pkcode = Pkcode
                _PackageBilling.Ipno = Ipno
                _PackageBilling.OccupDate = OccupDatetime
                _PackageBilling.ReleaseDate = ReleaseDatetime
                _PackageBilling.ReleaseType = ReleaseType
                _PackageBilling.Transtype = "ROM"
                _PackageBilling.MultiHospitalCode = Session("HoCode")

                _PackageBilling.Addrow = Addrow
                PackageList.Add(_PackageBilling)
            Next

            ' The service, visit, bill, physio and surgeon loops share one shape: take the ticked
            ' rows, copy their hidden keys, and tag each row with its section code and the
            ' admission. The fields copied differ by section. Bill rows also carry Billcnt, and
            ' physio rows carry the document type and two Itc values.
            For n As Integer = 0 To rptSvcDetl.Items.Count - 1
                If (CType(rptSvcDetl.Items(n).FindControl("chkInclude"), HtmlInputCheckBox)).Checked = True Then

                    Dim _PackageBilling As PatientPackageBillDto
                    _PackageBilling = New PatientPackageBillDto()

                    Dim Billslno = (CType(rptSvcDetl.Items(n).FindControl("hidBillslno"), HtmlInputHidden)).Value
                    Dim Itemcode = (CType(rptSvcDetl.Items(n).FindControl("hidItemcode"), HtmlInputHidden)).Value
                    Dim Pkcode = (CType(rptSvcDetl.Items(n).FindControl("hidSvcPkcode"), HtmlInputHidden)).Value
                    ' Val reads the leading number in the text and gives 0 for text that is not
                    ' numeric.
                    Net = Val((CType(rptSvcDetl.Items(n).FindControl("hidNet"), HtmlInputHidden)).Value)
                    TotalNet = TotalNet + Net

                    _PackageBilling.Billslno = Billslno
                    _PackageBilling.Itemcode = Itemcode
                    _PackageBilling.Pkcode = Pkcode

                    _PackageBilling.Ipno = Ipno
                    _PackageBilling.Transtype = "SVC"
                    PackageList.Add(_PackageBilling)
                End If
            Next

            For n As Integer = 0 To rptVstDetl.Items.Count - 1
                If (CType(rptVstDetl.Items(n).FindControl("chkInclude"), HtmlInputCheckBox)).Checked = True Then
                    Dim _PackageBilling As PatientPackageBillDto
                    _PackageBilling = New PatientPackageBillDto()

                    Dim Billslno = (CType(rptVstDetl.Items(n).FindControl("hidBillslno"), HtmlInputHidden)).Value
                    Dim Pkcode = (CType(rptVstDetl.Items(n).FindControl("hidVstPkcode"), HtmlInputHidden)).Value
                    Net = Val((CType(rptVstDetl.Items(n).FindControl("hidNet"), HtmlInputHidden)).Value)
                    TotalNet = TotalNet + Net

                    _PackageBilling.Billslno = Billslno
                    _PackageBilling.Pkcode = Pkcode

                    _PackageBilling.Ipno = Ipno
                    _PackageBilling.Transtype = "VST"
                    PackageList.Add(_PackageBilling)
                End If
            Next

            For n As Integer = 0 To rptBillDetl.Items.Count - 1
                If (CType(rptBillDetl.Items(n).FindControl("chkInclude"), HtmlInputCheckBox)).Checked = True Then

                    Dim _PackageBilling As PatientPackageBillDto
                    _PackageBilling = New PatientPackageBillDto()

                    Dim Billcnt = (CType(rptBillDetl.Items(n).FindControl("hidBillcnt"), HtmlInputHidden)).Value
                    Dim Billslno = (CType(rptBillDetl.Items(n).FindControl("hidBillslno"), HtmlInputHidden)).Value
                    Dim Itemcode = (CType(rptBillDetl.Items(n).FindControl("hidItemcode"), HtmlInputHidden)).Value
                    Dim Pkcode = (CType(rptBillDetl.Items(n).FindControl("hidBillPkcode"), HtmlInputHidden)).Value
                    Net = Val((CType(rptBillDetl.Items(n).FindControl("hidNet"), HtmlInputHidden)).Value)
                    TotalNet = TotalNet + Net

                    _PackageBilling.Billslno = Billslno
                    _PackageBilling.Pkcode = Pkcode
                    _PackageBilling.Itemcode = Itemcode
                    _PackageBilling.Billcnt = Billcnt
                    _PackageBilling.Ipno = Ipno
                    _PackageBilling.Transtype = "BIL"
                    PackageList.Add(_PackageBilling)
                End If
            Next

            For n As Integer = 0 To rptPhbDetl.Items.Count - 1
                If (CType(rptPhbDetl.Items(n).FindControl("chkInclude"), HtmlInputCheckBox)).Checked = True Then

                    Dim _PackageBilling As PatientPackageBillDto
                    _PackageBilling = New PatientPackageBillDto()
                    Dim Billslno = (CType(rptPhbDetl.Items(n).FindControl("hidBillslno"), HtmlInputHidden)).Value
                    Dim Doctype = (CType(rptPhbDetl.Items(n).FindControl("hidDoctype"), HtmlInputHidden)).Value
                    Dim Itcslno = (CType(rptPhbDetl.Items(n).FindControl("hidItcslno"), HtmlInputHidden)).Value
                    Dim Itcdocno = (CType(rptPhbDetl.Items(n).FindControl("hidItcdocno"), HtmlInputHidden)).Value
                    Dim Itemcode = (CType(rptPhbDetl.Items(n).FindControl("hidItemcode"), HtmlInputHidden)).Value
                    Dim Pkcode = (CType(rptPhbDetl.Items(n).FindControl("hidPhbPkcode"), HtmlInputHidden)).Value
                    Net = Val((CType(rptPhbDetl.Items(n).FindControl("hidNet"), HtmlInputHidden)).Value)
                    TotalNet = TotalNet + Net

                    _PackageBilling.Billslno = Billslno
                    _PackageBilling.Pkcode = Pkcode
                    _PackageBilling.Itemcode = Itemcode
                    _PackageBilling.Doctype = Doctype
                    _PackageBilling.Itcslno = Itcslno
                    _PackageBilling.Itcdocno = Itcdocno
                    _PackageBilling.Ipno = Ipno
                    _PackageBilling.Transtype = "PHB"
                    PackageList.Add(_PackageBilling)
                End If
            Next

            For n As Integer = 0 To rptSurDetl.Items.Count - 1
                If (CType(rptSurDetl.Items(n).FindControl("chkInclude"), HtmlInputCheckBox)).Checked = True Then

                    Dim _PackageBilling As PatientPackageBillDto
                    _PackageBilling = New PatientPackageBillDto()

                    Dim Billslno = (CType(rptSurDetl.Items(n).FindControl("hidBillslno"), HtmlInputHidden)).Value
                    Dim Pkcode = (CType(rptSurDetl.Items(n).FindControl("hidSurPkcode"), HtmlInputHidden)).Value
                    Net = Val((CType(rptSurDetl.Items(n).FindControl("hidNet"), HtmlInputHidden)).Value)
                    TotalNet = TotalNet + Net

                    _PackageBilling.Billslno = Billslno
                    _PackageBilling.Pkcode = Pkcode

                    _PackageBilling.Ipno = Ipno
                    _PackageBilling.Transtype = "SUR"
                    PackageList.Add(_PackageBilling)
                End If
            Next
            Dim dischargeBillBLL = New IpDischargeBillBLL()
            Dim status As String
            ' The rows go in the order room, service, visit, bill, physio, surgeon. Success is
            ' judged only by the returned string being exactly "True". Any other value shows
            ' "Failed to Save" and leaves the form as it was.
            status = dischargeBillBLL.SavePatientPackageBillDetails(PackageList, Reason, hidPkcode.Value, TotalAmount, hidIpno.Value)
            If status = "True" Then
                Dim msg As String = "Data saved successfully."
                _genFun.RunScript(Me, "ShowError('Info','" + msg + "');", True)
                ' Clears only the package fields and the section data. The patient header and
                ' hidIpno stay set, so BindPackage below can relist this admission's packages.
                txtPackname.Value = ""
                hidPkcode.Value = ""
                txtAmount.Value = ""
                txtStdate.Value = ""
                txtEndDate.Value = ""
                hidTotAmount.Value = ""
                hidTotAppamount.Value = ""
                txtDuration.Value = ""
                txtAppAmount.Value = ""

                rptSurDetl.DataSource = Nothing
                rptSurDetl.DataBind()
                rptPhbDetl.DataSource = Nothing
                rptPhbDetl.DataBind()
                rptBillDetl.DataSource = Nothing
                rptBillDetl.DataBind()
                rptVstDetl.DataSource = Nothing
                rptVstDetl.DataBind()
                rptSvcDetl.DataSource = Nothing
                rptSvcDetl.DataBind()

                rptRomDetl.DataSource = Nothing
                rptRomDetl.DataBind()

                ' Only the total lines are hidden here; the BillMain containers are left as they
                ' were. btClear_Click hides both.
                BillTotRom.Style.Add("display", "none")
                BillTotSvc.Style.Add("display", "none")
                BillTotVst.Style.Add("display", "none")
                BillTotBill.Style.Add("display", "none")
                BillTotPhb.Style.Add("display", "none")
                BillTotSur.Style.Add("display", "none")

                Me.BindPackage()
            Else
                Dim msg As String = "Failed to Save"
                _genFun.RunScript(Me, "ShowError('Warning','" + msg + "');", True)
            End If
        Catch ex As Exception
            _genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            _genFun.RunScript(Me, "ShowError('Warning','Failed to Save');", True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs for each bound bill row and skips the header, footer and separator templates. A row
    ''' whose hidColor is "Y" is highlighted. When the excluded-item box is checked, a row whose
    ''' include box is already ticked is hidden. Both rules set the same style attribute, so a row
    ''' that meets both ends up hidden.
    ''' </summary>
    Protected Sub rptBillDetl_ItemDataBound(sender As Object, e As RepeaterItemEventArgs)
        If (e.Item.ItemType = ListItemType.AlternatingItem) Or (e.Item.ItemType = ListItemType.Item) Then
            Dim Color = CType(e.Item.FindControl("hidColor"), HtmlInputHidden).Value
            If Color = "Y" Then
                Dim MyControl As HtmlTableRow = CType(e.Item.FindControl("rwSelected"), HtmlTableRow)
                MyControl.Attributes.Add("style", "background-color:#FDD7E4;font-weight:bold;")
            End If
            ' The include box's state here is the one set by the template's binding, because the
            ' user has not yet changed this newly bound row.
            If chkExludedItem.Checked = True Then
                If CType(e.Item.FindControl("chkInclude"), HtmlInputCheckBox).Checked = True Then
                    Dim MyDivision As HtmlTableRow = CType(e.Item.FindControl("rwSelected"), HtmlTableRow)
                    MyDivision.Attributes.Add("style", "display:none")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same highlight and hide rules as the bill section to the physio rows.
    ''' </summary>
    Protected Sub rptPhbDetl_ItemDataBound(sender As Object, e As RepeaterItemEventArgs)
        If (e.Item.ItemType = ListItemType.AlternatingItem) Or (e.Item.ItemType = ListItemType.Item) Then
            Dim Color = CType(e.Item.FindControl("hidColor"), HtmlInputHidden).Value
            If Color = "Y" Then
                Dim MyControl As HtmlTableRow = CType(e.Item.FindControl("rwSelected"), HtmlTableRow)
                MyControl.Attributes.Add("style", "background-color:#FDD7E4;font-weight:bold;")
            End If
            If chkExludedItem.Checked = True Then
                If CType(e.Item.FindControl("chkInclude"), HtmlInputCheckBox).Checked = True Then
                    Dim MyDivision As HtmlTableRow = CType(e.Item.FindControl("rwSelected"), HtmlTableRow)
                    MyDivision.Attributes.Add("style", "display:none")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same rules to the room rows, so the room template must also contain hidColor,
    ''' chkInclude and rwSelected, or FindControl returns Nothing.
    ''' </summary>
    Protected Sub rptRomDetl_ItemDataBound(sender As Object, e As RepeaterItemEventArgs)
        If (e.Item.ItemType = ListItemType.AlternatingItem) Or (e.Item.ItemType = ListItemType.Item) Then
            Dim Color = CType(e.Item.FindControl("hidColor"), HtmlInputHidden).Value
            If Color = "Y" Then
                Dim MyControl As HtmlTableRow = CType(e.Item.FindControl("rwSelected"), HtmlTableRow)
                MyControl.Attributes.Add("style", "background-color:#FDD7E4;font-weight:bold;")
            End If
            If chkExludedItem.Checked = True Then
                If CType(e.Item.FindControl("chkInclude"), HtmlInputCheckBox).Checked = True Then
                    Dim MyDivision As HtmlTableRow = CType(e.Item.FindControl("rwSelected"), HtmlTableRow)
                    MyDivision.Attributes.Add("style", "display:none")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same highlight and hide rules to the surgeon rows.
    ''' </summary>
    Protected Sub rptSurDetl_ItemDataBound(sender As Object, e As RepeaterItemEventArgs)
        If (e.Item.ItemType = ListItemType.AlternatingItem) Or (e.Item.ItemType = ListItemType.Item) Then
            Dim Color = CType(e.Item.FindControl("hidColor"), HtmlInputHidden).Value
            If Color = "Y" Then
                Dim MyControl As HtmlTableRow = CType(e.Item.FindControl("rwSelected"), HtmlTableRow)
                MyControl.Attributes.Add("style", "background-color:#FDD7E4;font-weight:bold;")
            End If
            If chkExludedItem.Checked = True Then
                If CType(e.Item.FindControl("chkInclude"), HtmlInputCheckBox).Checked = True Then
                    Dim MyDivision As HtmlTableRow = CType(e.Item.FindControl("rwSelected"), HtmlTableRow)
                    MyDivision.Attributes.Add("style", "display:none")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same highlight and hide rules to the service rows.
    ''' </summary>
    Protected Sub rptSvcDetl_ItemDataBound(sender As Object, e As RepeaterItemEventArgs)
        If (e.Item.ItemType = ListItemType.AlternatingItem) Or (e.Item.ItemType = ListItemType.Item) Then
            Dim Color = CType(e.Item.FindControl("hidColor"), HtmlInputHidden).Value
            If Color = "Y" Then
                Dim MyControl As HtmlTableRow = CType(e.Item.FindControl("rwSelected"), HtmlTableRow)
                MyControl.Attributes.Add("style", "background-color:#FDD7E4;font-weight:bold;")
            End If
            If chkExludedItem.Checked = True Then
                If CType(e.Item.FindControl("chkInclude"), HtmlInputCheckBox).Checked = True Then
                    Dim MyDivision As HtmlTableRow = CType(e.Item.FindControl("rwSelected"), HtmlTableRow)
                    MyDivision.Attributes.Add("style", "display:none")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same highlight and hide rules to the visit rows.
    ''' </summary>
    Protected Sub rptVstDetl_ItemDataBound(sender As Object, e As RepeaterItemEventArgs)
        If (e.Item.ItemType = ListItemType.AlternatingItem) Or (e.Item.ItemType = ListItemType.Item) Then
            Dim Color = CType(e.Item.FindControl("hidColor"), HtmlInputHidden).Value
            If Color = "Y" Then
                Dim MyControl As HtmlTableRow = CType(e.Item.FindControl("rwSelected"), HtmlTableRow)
                MyControl.Attributes.Add("style", "background-color:#FDD7E4;font-weight:bold;")
            End If
            If chkExludedItem.Checked = True Then
                If CType(e.Item.FindControl("chkInclude"), HtmlInputCheckBox).Checked = True Then
                    Dim MyDivision As HtmlTableRow = CType(e.Item.FindControl("rwSelected"), HtmlTableRow)
                    MyDivision.Attributes.Add("style", "display:none")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the page to its starting state. It clears the patient header, the package fields and
    ''' every repeater, and hides both the container and the total line of each section. It also
    ''' resets the insurance and copay hidden fields, which ClearData leaves set.
    ''' </summary>
    Protected Sub btClear_Click(sender As Object, e As EventArgs)
        Try

            txtSalutation.Value = ""
            txtName.Value = ""
            txtAddress1.Value = ""
            txtAddress2.Value = ""
            txtAddress3.Value = ""
            txtAddress4.Value = ""
            txtAge.Value = ""
            txtBed.Value = ""
            txtDocAdmitted.Value = ""
            txtRoomCategory.Value = ""
            txtAdmissionDate.Value = ""
            hidInsslno.Value = ""
            hidCopaybased.Value = ""
            hidIpno.Value = ""
            txtIpno.Value = ""
            txtPatientID.Value = ""

            txtPackname.Value = ""
            hidPkcode.Value = ""
            txtAmount.Value = ""
            txtStdate.Value = ""
            txtEndDate.Value = ""
            hidTotAmount.Value = ""
            hidTotAppamount.Value = ""

            rptSurDetl.DataSource = Nothing
            rptSurDetl.DataBind()
            rptPhbDetl.DataSource = Nothing
            rptPhbDetl.DataBind()
            rptBillDetl.DataSource = Nothing
            rptBillDetl.DataBind()
            rptVstDetl.DataSource = Nothing
            rptVstDetl.DataBind()
            rptSvcDetl.DataSource = Nothing
            rptSvcDetl.DataBind()
            rptRomDetl.DataSource = Nothing
            rptRomDetl.DataBind()

            rptPackage.DataSource = Nothing
            rptPackage.DataBind()
            ' Focus is set before the remaining fields are cleared, and the order does not matter
            ' because both take effect when the response is rendered.
            txtPatientID.Focus()

            txtAppAmount.Value = ""
            txtDuration.Value = ""

            BillMainRom.Style.Add("display", "none")
            BillMainSvc.Style.Add("display", "none")
            BillMainVst.Style.Add("display", "none")
            BillMainBill.Style.Add("display", "none")
            BillMainPhb.Style.Add("display", "none")
            BillMainSur.Style.Add("display", "none")

            BillTotRom.Style.Add("display", "none")
            BillTotSvc.Style.Add("display", "none")
            BillTotVst.Style.Add("display", "none")
            BillTotBill.Style.Add("display", "none")
            BillTotPhb.Style.Add("display", "none")
            BillTotSur.Style.Add("display", "none")

            hdnMaxView.Value = "N"

        Catch ex As Exception
            _genFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
