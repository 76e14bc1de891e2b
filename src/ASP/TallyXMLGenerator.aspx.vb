' Builds the control tree of the Tally XML generator page and fills two voucher repeaters row by
' row whenever they are data-bound. FrameworkInitialize points the page at a shared string
' resource and then calls __BuildControlTree. That method assembles the form: a script manager, an
' update panel holding the filter controls and the result list, and a fixed footer bar with a
' company list and two buttons. Each repeater's item template creates one table row per data item.
' Its DataBinding handlers fill the visible cells and hidden inputs from fields such as BILDATE,
' ACCOUNTNAME, DEBITAMT or DEBIT, CREDIT and NARRATION. Static markup comes either from inline
' literals or from contiguous slices of the shared resource, which is read only on first
' construction.
Imports System.Globalization
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
    ''' <summary>
    ''' Concrete page type for this request path. It inherits fields such as ScriptManager1,
    ''' UpdatePanel1 and both repeaters from FAInterface_TallyXMLGenerator and only assigns them
    ''' here, so the base page's code can reach the instances built below. IRequiresSessionState
    ''' gives each request read-write session access, so concurrent requests from one session are
    ''' handled one after another. DebuggerNonUserCode on the builders makes the debugger step over
    ''' them under Just My Code.
    ''' </summary>
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class fainterface_tallyxmlgenerator_aspx
        Inherits Global.FAInterface_TallyXMLGenerator
        Implements System.Web.SessionState.IRequiresSessionState

        ''' <summary>
        ''' Shared by every instance in the application domain. Once it is True, later constructions
        ''' skip the resource read and the dependency wrapping and reuse the two cached fields
        ''' below.
        ''' </summary>
        Private Shared __initialized As Boolean
        ''' <summary>
        ''' Opaque handle to the page's string resource. FrameworkInitialize hands it to
        ''' SetStringResourcePointer, after which every CreateResourceBasedLiteralControl call in
        ''' this class cuts its markup slice from it by offset and length.
        ''' </summary>
        Private Shared __stringResource As Object
        ''' <summary>
        ''' Wrapped form of the two dependency paths built in the constructor. FrameworkInitialize
        ''' attaches it to each instance through AddWrappedFileDependencies.
        ''' </summary>
        Private Shared __fileDependencies As Object

        <DebuggerNonUserCode()>
        Public Sub New()
            ' The base constructor runs first, so base-page field initializers exist before the
            ' path and timeout are set here.
            MyBase.New()
            ' Fixes the page's app-relative location rather than taking it from the request, so ~
            ' paths inside the page resolve against the FAInterface folder.
            Me.AppRelativeVirtualPath = "~/FAInterface/TallyXMLGenerator.aspx"
            ' First-construction check. The resource read and the dependency list happen here and
            ' are cached in the shared fields, so FrameworkInitialize can use them on every later
            ' request.
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' New String(1) {} declares an upper bound of 1, which gives two slots, one for
                ' each of the two assignments that follow.
                Dim dependencies() As String = New String(1) {}
                dependencies(0) = "~/FAInterface/TallyXMLGenerator.aspx"
                dependencies(1) = "~/FAInterface/TallyXMLGenerator.aspx.vb"
                ' The two paths are the page markup and its code file, wrapped once and reused by
                ' every instance through __fileDependencies.
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' ScriptTimeout is measured in seconds, so 30000000 allows roughly 347 days (30000000
            ' / 86400 ≈ 347.2). It sits outside the first-construction block, so it is assigned on
            ' every construction.
            Me.Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Returning False turns off wiring of page handlers by method name, such as Page_Load.
        ''' Page events therefore run only through handlers attached explicitly, for example Handles
        ''' clauses in the base page.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property

        <DebuggerNonUserCode()>
        Private Function __BuildControlScriptManager1() As ScriptManager
            ' Only one script manager may exist on a page. It must come before the UpdateProgress
            ' and UpdatePanel in the form, which is why the form builder adds it first.
            Dim __ctrl As ScriptManager = New ScriptManager()
            Me.ScriptManager1 = __ctrl
            __ctrl.ID = "ScriptManager1"
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control2(ByVal __ctrl As Control)
            Dim parser As IParserAccessor = CType(__ctrl, IParserAccessor)
            ' Content of the progress template: an empty divPageLoad element wrapped in
            ' whitespace. It runs when the UpdateProgress instantiates its template, not at page
            ' construction, and the div is shown only while an async postback of the associated
            ' panel is in flight.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            " & vbCrLf & "            <div id=""divPageLoad"">" & vbCrLf & "            </div>" & vbCrLf & "        "))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControlUpdateProgress1() As UpdateProgress
            Dim __ctrl As UpdateProgress = New UpdateProgress()
            Me.UpdateProgress1 = __ctrl
            ' CompiledTemplateBuilder turns the delegate into an ITemplate, so
            ' __BuildControl__control2 runs each time the progress control builds its template.
            __ctrl.ProgressTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control2))
            __ctrl.ID = "UpdateProgress1"
            ' Binds the progress display to UpdatePanel1 only, so async postbacks started from any
            ' other panel do not show it.
            __ctrl.AssociatedUpdatePanelID = "UpdatePanel1"
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhidHideResultRight() As HtmlInputHidden
            ' The four hidden inputs built by this and the next three methods are identical except
            ' for their ID and the inherited field they are stored in.
            Dim __ctrl As HtmlInputHidden = New HtmlInputHidden()
            ' Assigning the inherited field lets base-page code read or set the posted value.
            ' Because the control is created inside UpdatePanel1's template, it exists only after
            ' that template has been instantiated.
            Me.hidHideResultRight = __ctrl
            __ctrl.TemplateControl = Me
            ' Sets type=hidden explicitly as an attribute, so the rendered input carries it no
            ' matter what the attribute collection held before.
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            __ctrl.ID = "hidHideResultRight"
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhidStatus() As HtmlInputHidden
            Dim __ctrl As HtmlInputHidden = New HtmlInputHidden()
            ' Like hidHideResultRight, its Value travels with each postback. Client script and the
            ' base page can therefore exchange a status string through it without a visible field.
            Me.hidStatus = __ctrl
            __ctrl.TemplateControl = Me
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            __ctrl.ID = "hidStatus"
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhidCautionTyp() As HtmlInputHidden
            Dim __ctrl As HtmlInputHidden = New HtmlInputHidden()
            ' Another hidden round-trip field. It lives inside UpdatePanel1, so a partial postback
            ' from the panel both submits and rerenders it.
            Me.hidCautionTyp = __ctrl
            __ctrl.TemplateControl = Me
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            __ctrl.ID = "hidCautionTyp"
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhidcurdate() As HtmlInputHidden
            Dim __ctrl As HtmlInputHidden = New HtmlInputHidden()
            ' Hidden field for a current-date string, posted back with the form like the other
            ' three hidden inputs.
            Me.hidcurdate = __ctrl
            __ctrl.TemplateControl = Me
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            __ctrl.ID = "hidcurdate"
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control5() As ListItem
            Dim __ctrl As ListItem = New ListItem()
            ' Value is the string the dropdown posts back and the base page sees as the selection.
            ' Text is only the visible label, so changing Text alters what users read while
            ' changing Value alters what server code receives.
            __ctrl.Value = "OPCash"
            __ctrl.Text = "OP Cash Receipt's - Consolidated"
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control6() As ListItem
            Dim __ctrl As ListItem = New ListItem()
            ' Second option. Its position in the list follows the call order in
            ' __BuildControl__control4, not the method number.
            __ctrl.Value = "OPCredit"
            __ctrl.Text = "OP Credit receipts - Bill to Bill"
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control7() As ListItem
            Dim __ctrl As ListItem = New ListItem()
            ' The value OPCollection is shown as Credit Collection. Value and Text differ here, so
            ' code must compare against the Value.
            __ctrl.Value = "OPCollection"
            __ctrl.Text = "Credit Collection"
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control8() As ListItem
            Dim __ctrl As ListItem = New ListItem()
            ' Options with values starting with IP follow the OP group in the list order set by
            ' __BuildControl__control4.
            __ctrl.Value = "IPCash"
            __ctrl.Text = "IP Cash Bill - Consolidated"
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control9() As ListItem
            Dim __ctrl As ListItem = New ListItem()
            __ctrl.Value = "IPCredit"
            __ctrl.Text = "IP Credit Bill - Bill to Bill"
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control10() As ListItem
            Dim __ctrl As ListItem = New ListItem()
            ' Value AdvReceipt, label Advance Receipt. As with every item here, the posted key is
            ' Value.
            __ctrl.Value = "AdvReceipt"
            __ctrl.Text = "Advance Receipt"
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control11() As ListItem
            Dim __ctrl As ListItem = New ListItem()
            ' Value and Text are the same string for this item.
            __ctrl.Value = "Pharmacy"
            __ctrl.Text = "Pharmacy"
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control12() As ListItem
            Dim __ctrl As ListItem = New ListItem()
            ' Last option added, so its index is 7 in the zero-based item list.
            __ctrl.Value = "StorePurchase"
            __ctrl.Text = "Store Purchase"
            Return __ctrl
        End Function

        ''' <summary>
        ''' Fills the dropdown's own item collection in a fixed order. The eight Add calls give
        ''' indexes 0 to 7, so OPCash is index 0. A DropDownList with items always reports a
        ''' selection, so OPCash is the selected value until the user picks another.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control4(ByVal __ctrl As ListItemCollection)
            Dim opCashItem As ListItem = Me.__BuildControl__control5()
            __ctrl.Add(opCashItem)
            Dim opCreditItem As ListItem = Me.__BuildControl__control6()
            __ctrl.Add(opCreditItem)
            Dim opCollectionItem As ListItem = Me.__BuildControl__control7()
            __ctrl.Add(opCollectionItem)
            Dim ipCashItem As ListItem = Me.__BuildControl__control8()
            __ctrl.Add(ipCashItem)
            Dim ipCreditItem As ListItem = Me.__BuildControl__control9()
            __ctrl.Add(ipCreditItem)
            Dim advReceiptItem As ListItem = Me.__BuildControl__control10()
            __ctrl.Add(advReceiptItem)
            Dim pharmacyItem As ListItem = Me.__BuildControl__control11()
            __ctrl.Add(pharmacyItem)
            Dim storePurchaseItem As ListItem = Me.__BuildControl__control12()
            __ctrl.Add(storePurchaseItem)
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControlddlXMLFileType() As DropDownList
            ' File-type selector inside UpdatePanel1. Its posted value decides which kind of
            ' voucher list the base page works with.
            Dim __ctrl As DropDownList = New DropDownList()
            Me.ddlXMLFileType = __ctrl
            __ctrl.TemplateControl = Me
            ' ApplyStyleSheetSkin applies the theme skin before the explicit properties below are
            ' set, so the ID, Width and AutoPostBack assigned afterwards override any skin values.
            __ctrl.ApplyStyleSheetSkin(Me)
            __ctrl.ID = "ddlXMLFileType"
            ' 100.0 with UnitType.Percentage renders as width 100%, filling its containing cell.
            __ctrl.Width = New Unit(100.0R, UnitType.Percentage)
            ' Posts back on every selection change. Because the list sits inside UpdatePanel1, the
            ' postback is partial and rerenders only the panel, including the result repeaters.
            __ctrl.AutoPostBack = True
            ' Passes the control's own Items collection, so the eight options belong to this
            ' instance and are added once per page construction.
            Me.__BuildControl__control4(__ctrl.Items)
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControltxtFrmDate() As HtmlInputText
            Dim __ctrl As HtmlInputText = New HtmlInputText()
            Me.txtFrmDate = __ctrl
            __ctrl.TemplateControl = Me
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "text")
            ' Clicking calls the client function FrDate(). The readonly attribute below blocks
            ' typing, so the value can change only through script.
            CType(__ctrl, IAttributeAccessor).SetAttribute("onclick", "FrDate();")
            __ctrl.ID = "txtFrmDate"
            ' Readonly inputs, unlike disabled ones, are still submitted with the form, so the
            ' base page receives the chosen date on postback.
            CType(__ctrl, IAttributeAccessor).SetAttribute("readonly", "readonly")
            CType(__ctrl, IAttributeAccessor).SetAttribute("placeholder", "Date From")
            ' A fixed 100px width, while the file-type list is sized as a percentage of its cell.
            CType(__ctrl, IAttributeAccessor).SetAttribute("style", "width: 100px;")
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControltxtToDate() As HtmlInputText
            Dim __ctrl As HtmlInputText = New HtmlInputText()
            Me.txtToDate = __ctrl
            __ctrl.TemplateControl = Me
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "text")
            ' Counterpart to txtFrmDate: the click calls ToDate(), and the readonly attribute
            ' below again keeps the value script-only while still posting it back.
            CType(__ctrl, IAttributeAccessor).SetAttribute("onclick", "ToDate();")
            __ctrl.ID = "txtToDate"
            CType(__ctrl, IAttributeAccessor).SetAttribute("readonly", "readonly")
            CType(__ctrl, IAttributeAccessor).SetAttribute("placeholder", "Date To")
            CType(__ctrl, IAttributeAccessor).SetAttribute("style", "width: 100px;")
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlbtnSearch() As HtmlInputButton
            Dim __ctrl As HtmlInputButton = New HtmlInputButton()
            Me.btnSearch = __ctrl
            __ctrl.TemplateControl = Me
            ' type=button does not submit the form by itself. Any postback from this button comes
            ' from script, including the postback script the control renders when a ServerClick
            ' handler is attached.
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "button")
            __ctrl.ID = "btnSearch"
            ' The style value contains a line break and indentation. Browsers treat that
            ' whitespace inside an inline style as insignificant.
            CType(__ctrl, IAttributeAccessor).SetAttribute("style", "width: 100%; margin-top: 0px;" & vbCrLf & "                                                height: 35px;")
            CType(__ctrl, IAttributeAccessor).SetAttribute("title", "Click To Search List")
            ' Value is the button caption rendered as the input's value attribute.
            __ctrl.Value = "Show Data"
            CType(__ctrl, IAttributeAccessor).SetAttribute("class", "NewButton")
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control13(ByVal __ctrl As Control)
            Dim parser As IParserAccessor = CType(__ctrl, IParserAccessor)
            ' Header of the first repeater taken from the string resource: offset 0, length 1606,
            ' ASCII-only. The slices in this class are contiguous: 0+1606 = 1606 is where the
            ' second repeater's header begins, 1606+1946 = 3552 is where the filter-area slice
            ' begins, and the chain ends at 5974+15427 = 21401. Editing the resource means keeping
            ' every offset in step.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(0, 1606, True))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control15() As DataBoundLiteralControl
            ' DataBoundLiteralControl(2, 1) holds two static strings and one bound slot, rendered
            ' as static0, bound0, static1. Here that is the row opening with the serial cell, then
            ' the serial number, then indentation for the hidden input that follows.
            Dim __ctrl As DataBoundLiteralControl = New DataBoundLiteralControl(2, 1)
            __ctrl.TemplateControl = Me
            __ctrl.SetStaticString(0, vbCrLf & "                            <tr>" & vbCrLf & "                                <td style=""width: 5%;"">" & vbCrLf & "                                    ")
            __ctrl.SetStaticString(1, vbCrLf & "                                    ")
            ' Bound text exists only after this DataBinding handler runs. If the repeater is
            ' rendered without DataBind, the slot stays empty and only the static markup appears.
            AddHandler __ctrl.DataBinding, AddressOf Me.__DataBind__control15
            Return __ctrl
        End Function

        ''' <summary>
        ''' Runs once per repeater item during data binding. BindingContainer is the RepeaterItem
        ''' because the row controls are added directly to the item template's container.
        ''' </summary>
        Public Sub __DataBind__control15(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim target As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            Dim item As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
            ' ItemIndex is zero-based, so adding 1 gives a serial starting at 1: the first row
            ' shows 1 and ItemIndex 4 shows 5. The numbering restarts on each bind and does not
            ' depend on the data.
            target.SetDataBoundString(0, System.Convert.ToString(item.ItemIndex + 1, CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control16() As HtmlInputHidden
            Dim __ctrl As HtmlInputHidden = New HtmlInputHidden()
            __ctrl.TemplateControl = Me
            ' The ID hidSlno repeats in every row, but each RepeaterItem is a naming container, so
            ' each rendered input gets its own client ID prefixed by the repeater and item.
            __ctrl.ID = "hidSlno"
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            AddHandler __ctrl.DataBinding, AddressOf Me.__DataBinding__control16
            Return __ctrl
        End Function

        Public Sub __DataBinding__control16(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
            Dim item As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
            ' Holds the same 1-based serial as the visible cell, as a string. For example,
            ' ItemIndex 2 gives the value "3".
            target.Value = System.Convert.ToString(item.ItemIndex + 1, CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control17() As DataBoundLiteralControl
            ' Closes the serial cell and opens the date cell. The single bound slot carries the
            ' formatted voucher date.
            Dim __ctrl As DataBoundLiteralControl = New DataBoundLiteralControl(2, 1)
            __ctrl.TemplateControl = Me
            __ctrl.SetStaticString(0, vbCrLf & "                                </td>" & vbCrLf & "                                <td style=""width: 10%;"">" & vbCrLf & "                                    ")
            __ctrl.SetStaticString(1, vbCrLf & "                                    ")
            AddHandler __ctrl.DataBinding, AddressOf Me.__DataBind__control17
            Return __ctrl
        End Function

        Public Sub __DataBind__control17(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim target As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            Dim item As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
            ' CDate converts the row's BILDATE value, which is passed with the pattern
            ' "dd/MM/yyyy" to GetDateString on a new GenFunction instance created for each row. A
            ' DBNull or non-date BILDATE makes CDate throw InvalidCastException, which aborts the
            ' bind.
            target.SetDataBoundString(0, System.Convert.ToString(New GenFunction().GetDateString(CDate(item.DataItem("BILDATE")), "dd/MM/yyyy"), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control18() As HtmlInputHidden
            Dim __ctrl As HtmlInputHidden = New HtmlInputHidden()
            __ctrl.TemplateControl = Me
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ' The hidden ID repeats per row like hidSlno. The naming container of each item keeps
            ' the client IDs distinct.
            __ctrl.ID = "hiduniqueslno"
            AddHandler __ctrl.DataBinding, AddressOf Me.__DataBinding__control18
            Return __ctrl
        End Function

        Public Sub __DataBinding__control18(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
            Dim item As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
            ' Carries the row key UNIQUEID, which is not shown in any visible cell.
            ' Convert.ToString turns DBNull into an empty string, so a missing key produces an
            ' empty value rather than an exception.
            target.Value = System.Convert.ToString(item.DataItem("UNIQUEID"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control19() As HtmlInputHidden
            Dim __ctrl As HtmlInputHidden = New HtmlInputHidden()
            __ctrl.TemplateControl = Me
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            __ctrl.ID = "hidVoucherDate"
            AddHandler __ctrl.DataBinding, AddressOf Me.__DataBinding__control19
            Return __ctrl
        End Function

        Public Sub __DataBinding__control19(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
            Dim item As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
            ' Uses the same conversion and pattern as the visible date cell, so the hidden and
            ' displayed dates of a row always match. It also throws on a DBNull BILDATE, like the
            ' visible cell.
            target.Value = System.Convert.ToString(New GenFunction().GetDateString(CDate(item.DataItem("BILDATE")), "dd/MM/yyyy"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control20() As HtmlInputHidden
            Dim __ctrl As HtmlInputHidden = New HtmlInputHidden()
            __ctrl.TemplateControl = Me
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            __ctrl.ID = "hidDebitAmount"
            AddHandler __ctrl.DataBinding, AddressOf Me.__DataBinding__control20
            Return __ctrl
        End Function

        Public Sub __DataBinding__control20(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
            Dim item As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
            ' Stores the raw DEBITAMT value even when it is zero, whereas the visible debit cell
            ' renders zero as blank. Code reading this field therefore gets the zero value, not an
            ' empty string, for rows without a debit.
            target.Value = System.Convert.ToString(item.DataItem("DEBITAMT"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control21() As HtmlInputHidden
            Dim __ctrl As HtmlInputHidden = New HtmlInputHidden()
            __ctrl.TemplateControl = Me
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            __ctrl.ID = "hidCreditAmount"
            AddHandler __ctrl.DataBinding, AddressOf Me.__DataBinding__control21
            Return __ctrl
        End Function

        Public Sub __DataBinding__control21(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
            Dim item As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
            ' Raw CREDIT value for the row. Unlike the visible credit cell, zero is kept as the
            ' zero value.
            target.Value = System.Convert.ToString(item.DataItem("CREDIT"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control22() As HtmlInputHidden
            Dim __ctrl As HtmlInputHidden = New HtmlInputHidden()
            __ctrl.TemplateControl = Me
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            __ctrl.ID = "hidNarration"
            AddHandler __ctrl.DataBinding, AddressOf Me.__DataBinding__control22
            Return __ctrl
        End Function

        Public Sub __DataBinding__control22(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
            Dim item As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
            ' Unencoded narration text stored as the input's value. The visible cell for the same
            ' row uses an HTML-encoded copy.
            target.Value = System.Convert.ToString(item.DataItem("NARRATION"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control23() As HtmlInputHidden
            Dim __ctrl As HtmlInputHidden = New HtmlInputHidden()
            __ctrl.TemplateControl = Me
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            __ctrl.ID = "hidLedgerName"
            AddHandler __ctrl.DataBinding, AddressOf Me.__DataBinding__control23
            Return __ctrl
        End Function

        Public Sub __DataBinding__control23(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
            Dim item As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
            ' Raw ACCOUNTNAME. The visible name cell may add an indentation prefix to this text,
            ' but the hidden value never has it.
            target.Value = System.Convert.ToString(item.DataItem("ACCOUNTNAME"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control24() As DataBoundLiteralControl
            ' Five static strings around four bound slots, rendered s0 b0 s1 b1 s2 b2 s3 b3 s4.
            ' Slot 0 is the bold account name, slot 1 the right-aligned debit, slot 2 the credit
            ' inside a Trimchar div, and slot 3 the narration inside a Trimchar div, followed by
            ' the row close.
            Dim __ctrl As DataBoundLiteralControl = New DataBoundLiteralControl(5, 4)
            __ctrl.TemplateControl = Me
            __ctrl.SetStaticString(0, vbCrLf & "                                </td>" & vbCrLf & "                                <td style=""width: 10%;"">" & vbCrLf & "                                    <b>" & vbCrLf & "                                        ")
            __ctrl.SetStaticString(1, "</b>" & vbCrLf & "                                </td>" & vbCrLf & "                                <td style=""width: 5%; text-align: right;"">" & vbCrLf & "                                    ")
            __ctrl.SetStaticString(2, vbCrLf & "                                </td>" & vbCrLf & "                                <td style=""width: 5%; text-align: right;"">" & vbCrLf & "                                    <div class=""Trimchar"">" & vbCrLf & "                                        ")
            __ctrl.SetStaticString(3, vbCrLf & "                                    </div>" & vbCrLf & "                                </td>" & vbCrLf & "                                <td style=""width: 10%; padding-left: 2%;"">" & vbCrLf & "                                    <div class=""Trimchar"">" & vbCrLf & "                                        ")
            __ctrl.SetStaticString(4, "</div>" & vbCrLf & "                                </td>" & vbCrLf & "                            </tr>" & vbCrLf & "                        ")
            AddHandler __ctrl.DataBinding, AddressOf Me.__DataBind__control24
            Return __ctrl
        End Function

        ''' <summary>
        ''' The static strings in __BuildControl__control24 assume all four slots are set here. An
        ''' unset slot renders empty between the static pieces.
        ''' </summary>
        Public Sub __DataBind__control24(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim target As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            Dim item As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
            ' A row whose CREDIT equals zero shows the account name flush. Any other row gets six
            ' &nbsp; entities in front of the name, which indents credit-side lines. The name is
            ' encoded before the prefix is added, so the entities stay markup while the name's own
            ' characters are escaped. For example, CREDIT 500 with name Sales & Co renders six
            ' spaces, then Sales &amp; Co.
            target.SetDataBoundString(0, System.Convert.ToString(If(item.DataItem("CREDIT") = 0, System.Web.HttpUtility.HtmlEncode(System.Convert.ToString(item.DataItem("ACCOUNTNAME"), CultureInfo.CurrentCulture)), "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & System.Web.HttpUtility.HtmlEncode(System.Convert.ToString(item.DataItem("ACCOUNTNAME"), CultureInfo.CurrentCulture))), CultureInfo.CurrentCulture))
            ' A zero debit renders as an empty cell, so each row shows only its nonzero side. For
            ' example, DEBITAMT 0 and CREDIT 250 give a blank debit cell and 250 in the credit
            ' cell. The amounts are written without encoding.
            target.SetDataBoundString(1, System.Convert.ToString(If(item.DataItem("DEBITAMT") = 0, "", item.DataItem("DEBITAMT")), CultureInfo.CurrentCulture))
            target.SetDataBoundString(2, System.Convert.ToString(If(item.DataItem("CREDIT") = 0, "", item.DataItem("CREDIT")), CultureInfo.CurrentCulture))
            ' Narration is HTML-encoded because it lands as element text inside the Trimchar div.
            target.SetDataBoundString(3, System.Web.HttpUtility.HtmlEncode(System.Convert.ToString(item.DataItem("NARRATION"), CultureInfo.CurrentCulture)))
        End Sub

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control14(ByVal __ctrl As Control)
            ' Builds one table row per data item, and the order of additions matters because the
            ' static strings split the markup. rowStart opens the row and the serial cell, and the
            ' serial hidden input sits inside that cell. dateCell closes it and opens the date
            ' cell, which then receives all six hidden inputs. rowEnd closes the date cell and
            ' adds the name, debit, credit and narration cells.
            Dim rowStart As DataBoundLiteralControl = Me.__BuildControl__control15()
            Dim rowEnd As DataBoundLiteralControl
            Dim slnoHidden As HtmlInputHidden
            Dim dateCell As DataBoundLiteralControl
            Dim uniqueHidden, voucherDateHidden, debitHidden, creditHidden, narrationHidden, ledgerHidden As HtmlInputHidden
            Dim parser As IParserAccessor = CType(__ctrl, IParserAccessor)
            parser.AddParsedSubObject(rowStart)
            slnoHidden = Me.__BuildControl__control16()
            parser.AddParsedSubObject(slnoHidden)
            dateCell = Me.__BuildControl__control17()
            parser.AddParsedSubObject(dateCell)
            uniqueHidden = Me.__BuildControl__control18()
            parser.AddParsedSubObject(uniqueHidden)
            ' The whitespace literals between the hidden inputs only reproduce markup spacing and
            ' carry no data.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            voucherDateHidden = Me.__BuildControl__control19()
            parser.AddParsedSubObject(voucherDateHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            debitHidden = Me.__BuildControl__control20()
            parser.AddParsedSubObject(debitHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            creditHidden = Me.__BuildControl__control21()
            parser.AddParsedSubObject(creditHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            narrationHidden = Me.__BuildControl__control22()
            parser.AddParsedSubObject(narrationHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            ledgerHidden = Me.__BuildControl__control23()
            parser.AddParsedSubObject(ledgerHidden)
            ' Must be added last, because its first static string closes the date cell that the
            ' hidden inputs above were placed in.
            rowEnd = Me.__BuildControl__control24()
            parser.AddParsedSubObject(rowEnd)
        End Sub

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control25(ByVal __ctrl As Control)
            Dim parser As IParserAccessor = CType(__ctrl, IParserAccessor)
            ' The footer only closes the table element, so the header slice has to open it. Header
            ' and footer together wrap every item row.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            </table>" & vbCrLf & "                        "))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControlRptVoucherDetails() As Repeater
            Dim __ctrl As Repeater = New Repeater()
            ' Stored in the inherited field so the base page can set its data source, bind it, or
            ' change its visibility.
            Me.RptVoucherDetails = __ctrl
            __ctrl.HeaderTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control13))
            ' The Repeater calls __BuildControl__control14 once per data item. Each row therefore
            ' gets fresh controls, and their DataBinding handlers run against that row's item.
            __ctrl.ItemTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control14))
            __ctrl.FooterTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control25))
            __ctrl.ID = "RptVoucherDetails"
            ' Starts hidden, so it renders nothing until code sets Visible to True.
            ' RptVoucerDetailsNew has no such setting and renders by default.
            __ctrl.Visible = False
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control26(ByVal __ctrl As Control)
            Dim parser As IParserAccessor = CType(__ctrl, IParserAccessor)
            ' Header of the second repeater: offset 1606, length 1946. It starts exactly where the
            ' first header's slice ends.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(1606, 1946, True))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control28() As DataBoundLiteralControl
            ' Same row opening and serial cell as in the first repeater, so both tables start each
            ' row the same way.
            Dim __ctrl As DataBoundLiteralControl = New DataBoundLiteralControl(2, 1)
            __ctrl.TemplateControl = Me
            __ctrl.SetStaticString(0, vbCrLf & "                            <tr>" & vbCrLf & "                                <td style=""width: 5%;"">" & vbCrLf & "                                    ")
            __ctrl.SetStaticString(1, vbCrLf & "                                    ")
            AddHandler __ctrl.DataBinding, AddressOf Me.__DataBind__control28
            Return __ctrl
        End Function

        Public Sub __DataBind__control28(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim target As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            Dim item As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
            ' 1-based serial, the same as in the first repeater: ItemIndex 0 renders 1.
            target.SetDataBoundString(0, System.Convert.ToString(item.ItemIndex + 1, CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control29() As HtmlInputHidden
            Dim __ctrl As HtmlInputHidden = New HtmlInputHidden()
            __ctrl.TemplateControl = Me
            ' hidSlno is reused in this repeater as well. Each repeater and each item is its own
            ' naming container, so the client IDs do not collide.
            __ctrl.ID = "hidSlno"
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            AddHandler __ctrl.DataBinding, AddressOf Me.__DataBinding__control29
            Return __ctrl
        End Function

        Public Sub __DataBinding__control29(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
            Dim item As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
            ' Hidden copy of the 1-based serial for this repeater's rows.
            target.Value = System.Convert.ToString(item.ItemIndex + 1, CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control30() As DataBoundLiteralControl
            ' Four static strings around three bound slots, rendered s0 b0 s1 b1 s2 b2 s3. Slot 0
            ' is the TYP cell, slot 1 the REFNO cell, and slot 2 the date, in the cell that then
            ' receives the hidden inputs.
            Dim __ctrl As DataBoundLiteralControl = New DataBoundLiteralControl(4, 3)
            __ctrl.TemplateControl = Me
            __ctrl.SetStaticString(0, vbCrLf & "                                </td>" & vbCrLf & "                                <td style=""width: 10%;"">" & vbCrLf & "                                    ")
            __ctrl.SetStaticString(1, "</div>" & vbCrLf & "                                </td>" & vbCrLf & "                                <td style=""width: 5%;"">" & vbCrLf & "                                    ")
            __ctrl.SetStaticString(2, "</div>" & vbCrLf & "                                </td>" & vbCrLf & "                                <td style=""width: 10%;"">" & vbCrLf & "                                    ")
            __ctrl.SetStaticString(3, vbCrLf & "                                    ")
            AddHandler __ctrl.DataBinding, AddressOf Me.__DataBind__control30
            Return __ctrl
        End Function

        Public Sub __DataBind__control30(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim target As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            Dim item As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
            ' TYP and REFNO are HTML-encoded because they land as cell text. The date string from
            ' GetDateString is passed through without encoding.
            target.SetDataBoundString(0, System.Web.HttpUtility.HtmlEncode(System.Convert.ToString(item.DataItem("TYP"), CultureInfo.CurrentCulture)))
            target.SetDataBoundString(1, System.Web.HttpUtility.HtmlEncode(System.Convert.ToString(item.DataItem("REFNO"), CultureInfo.CurrentCulture)))
            ' Same BILDATE conversion as the first repeater, so a DBNull date also throws here
            ' during binding.
            target.SetDataBoundString(2, System.Convert.ToString(New GenFunction().GetDateString(CDate(item.DataItem("BILDATE")), "dd/MM/yyyy"), CultureInfo.CurrentCulture))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control31() As HtmlInputHidden
            Dim __ctrl As HtmlInputHidden = New HtmlInputHidden()
            __ctrl.TemplateControl = Me
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            __ctrl.ID = "hiduniqueslno"
            AddHandler __ctrl.DataBinding, AddressOf Me.__DataBinding__control31
            Return __ctrl
        End Function

        Public Sub __DataBinding__control31(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
            Dim item As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
            ' Row key from UNIQUEID. Convert.ToString turns DBNull into an empty string, as in the
            ' first repeater.
            target.Value = System.Convert.ToString(item.DataItem("UNIQUEID"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control32() As HtmlInputHidden
            Dim __ctrl As HtmlInputHidden = New HtmlInputHidden()
            __ctrl.TemplateControl = Me
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            __ctrl.ID = "hidVoucherDate"
            AddHandler __ctrl.DataBinding, AddressOf Me.__DataBinding__control32
            Return __ctrl
        End Function

        Public Sub __DataBinding__control32(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
            Dim item As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
            ' Hidden date with the same dd/MM/yyyy pattern as the visible date slot of this row.
            target.Value = System.Convert.ToString(New GenFunction().GetDateString(CDate(item.DataItem("BILDATE")), "dd/MM/yyyy"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control33() As HtmlInputHidden
            Dim __ctrl As HtmlInputHidden = New HtmlInputHidden()
            __ctrl.TemplateControl = Me
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            __ctrl.ID = "hidDebitAmount"
            AddHandler __ctrl.DataBinding, AddressOf Me.__DataBinding__control33
            Return __ctrl
        End Function

        Public Sub __DataBinding__control33(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
            Dim item As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
            ' This repeater reads DEBIT, whereas the first repeater reads DEBITAMT, so the two
            ' repeaters expect rows with different column names for the debit amount.
            target.Value = System.Convert.ToString(item.DataItem("DEBIT"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control34() As HtmlInputHidden
            Dim __ctrl As HtmlInputHidden = New HtmlInputHidden()
            __ctrl.TemplateControl = Me
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            __ctrl.ID = "hidCreditAmount"
            AddHandler __ctrl.DataBinding, AddressOf Me.__DataBinding__control34
            Return __ctrl
        End Function

        Public Sub __DataBinding__control34(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
            Dim item As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
            ' Raw CREDIT value. Zero is kept here, while the visible credit cell blanks it.
            target.Value = System.Convert.ToString(item.DataItem("CREDIT"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control35() As HtmlInputHidden
            Dim __ctrl As HtmlInputHidden = New HtmlInputHidden()
            __ctrl.TemplateControl = Me
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            __ctrl.ID = "hidNarration"
            AddHandler __ctrl.DataBinding, AddressOf Me.__DataBinding__control35
            Return __ctrl
        End Function

        Public Sub __DataBinding__control35(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
            Dim item As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
            ' Unencoded narration stored in the hidden input, like the first repeater's
            ' hidNarration.
            target.Value = System.Convert.ToString(item.DataItem("NARRATION"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control36() As HtmlInputHidden
            Dim __ctrl As HtmlInputHidden = New HtmlInputHidden()
            __ctrl.TemplateControl = Me
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            __ctrl.ID = "hidLedgerName"
            AddHandler __ctrl.DataBinding, AddressOf Me.__DataBinding__control36
            Return __ctrl
        End Function

        Public Sub __DataBinding__control36(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
            Dim item As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
            ' Raw account name, without the indentation prefix the visible cell may add.
            target.Value = System.Convert.ToString(item.DataItem("ACCOUNTNAME"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control37() As DataBoundLiteralControl
            ' Six static strings around five bound slots, rendered s0 b0 s1 b1 s2 b2 s3 b3 s4 b4
            ' s5. s3 ends by opening a single-quoted title attribute and s4 closes it, so slot 3
            ' lands inside title='…' and slot 4 lands as text in that cell's Trimchar div.
            Dim __ctrl As DataBoundLiteralControl = New DataBoundLiteralControl(6, 5)
            __ctrl.TemplateControl = Me
            __ctrl.SetStaticString(0, vbCrLf & "                                </td>" & vbCrLf & "                                <td style=""width: 10%;"">" & vbCrLf & "                                    <b>" & vbCrLf & "                                        ")
            __ctrl.SetStaticString(1, "</b>" & vbCrLf & "                                </td>" & vbCrLf & "                                <td style=""width: 5%; text-align: right;"">" & vbCrLf & "                                    ")
            __ctrl.SetStaticString(2, vbCrLf & "                                </td>" & vbCrLf & "                                <td style=""width: 10%; text-align: right;"">" & vbCrLf & "                                    <div class=""Trimchar"">" & vbCrLf & "                                        ")
            ' The narration cell here is 20% wide with a title attribute. The first repeater's
            ' narration cell is 10% wide and has no title.
            __ctrl.SetStaticString(3, vbCrLf & "                                    </div>" & vbCrLf & "                                </td>" & vbCrLf & "                                <td style=""width: 20%; padding-left: 2%;"" title='")
            __ctrl.SetStaticString(4, "'>" & vbCrLf & "                                    <div class=""Trimchar"">" & vbCrLf & "                                        ")
            __ctrl.SetStaticString(5, "</div>" & vbCrLf & "                                </td>" & vbCrLf & "                            </tr>" & vbCrLf & "                        ")
            AddHandler __ctrl.DataBinding, AddressOf Me.__DataBind__control37
            Return __ctrl
        End Function

        Public Sub __DataBind__control37(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim target As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            Dim item As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
            ' Same rule as the first repeater: a zero CREDIT shows the name flush, any other value
            ' prefixes six &nbsp; entities after encoding the name.
            target.SetDataBoundString(0, System.Convert.ToString(If(item.DataItem("CREDIT") = 0, System.Web.HttpUtility.HtmlEncode(System.Convert.ToString(item.DataItem("ACCOUNTNAME"), CultureInfo.CurrentCulture)), "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & System.Web.HttpUtility.HtmlEncode(System.Convert.ToString(item.DataItem("ACCOUNTNAME"), CultureInfo.CurrentCulture))), CultureInfo.CurrentCulture))
            ' Uses DEBIT, blanking zero. For example, DEBIT 1200 with CREDIT 0 shows 1200 in the
            ' debit cell and leaves the credit cell empty.
            target.SetDataBoundString(1, System.Convert.ToString(If(item.DataItem("DEBIT") = 0, "", item.DataItem("DEBIT")), CultureInfo.CurrentCulture))
            target.SetDataBoundString(2, System.Convert.ToString(If(item.DataItem("CREDIT") = 0, "", item.DataItem("CREDIT")), CultureInfo.CurrentCulture))
            ' Slot 3 is written into the single-quoted title attribute opened by static string 3,
            ' using HtmlEncode.
            target.SetDataBoundString(3, System.Web.HttpUtility.HtmlEncode(System.Convert.ToString(item.DataItem("NARRATION"), CultureInfo.CurrentCulture)))
            ' Slot 4 is the narration text shown inside the Trimchar div, using
            ' HtmlAttributeEncode.
            target.SetDataBoundString(4, System.Web.HttpUtility.HtmlAttributeEncode(System.Convert.ToString(item.DataItem("NARRATION"), CultureInfo.CurrentCulture)))
        End Sub

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control27(ByVal __ctrl As Control)
            ' Same build order as the first item template, but typeCell adds TYP, REFNO and the
            ' date before the six hidden inputs, which then sit in the date cell closed by rowEnd.
            Dim rowStart As DataBoundLiteralControl = Me.__BuildControl__control28()
            Dim rowEnd As DataBoundLiteralControl
            Dim slnoHidden As HtmlInputHidden
            Dim typeCell As DataBoundLiteralControl
            Dim uniqueHidden, voucherDateHidden, debitHidden, creditHidden, narrationHidden, ledgerHidden As HtmlInputHidden
            Dim parser As IParserAccessor = CType(__ctrl, IParserAccessor)
            parser.AddParsedSubObject(rowStart)
            slnoHidden = Me.__BuildControl__control29()
            parser.AddParsedSubObject(slnoHidden)
            typeCell = Me.__BuildControl__control30()
            parser.AddParsedSubObject(typeCell)
            uniqueHidden = Me.__BuildControl__control31()
            parser.AddParsedSubObject(uniqueHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            voucherDateHidden = Me.__BuildControl__control32()
            parser.AddParsedSubObject(voucherDateHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            debitHidden = Me.__BuildControl__control33()
            parser.AddParsedSubObject(debitHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            creditHidden = Me.__BuildControl__control34()
            parser.AddParsedSubObject(creditHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            narrationHidden = Me.__BuildControl__control35()
            parser.AddParsedSubObject(narrationHidden)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            ledgerHidden = Me.__BuildControl__control36()
            parser.AddParsedSubObject(ledgerHidden)
            ' Added last because its first static string closes the date cell that holds the
            ' hidden inputs.
            rowEnd = Me.__BuildControl__control37()
            parser.AddParsedSubObject(rowEnd)
        End Sub

        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control38(ByVal __ctrl As Control)
            Dim parser As IParserAccessor = CType(__ctrl, IParserAccessor)
            ' Closes the table opened by this repeater's header slice.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            </table>" & vbCrLf & "                        "))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControlRptVoucerDetailsNew() As Repeater
            Dim __ctrl As Repeater = New Repeater()
            Me.RptVoucerDetailsNew = __ctrl
            __ctrl.HeaderTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control26))
            ' Builds one set of row controls per data item through __BuildControl__control27.
            __ctrl.ItemTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control27))
            __ctrl.FooterTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control38))
            __ctrl.ID = "RptVoucerDetailsNew"
            ' Visible is left at its default, so this repeater renders whenever it has data,
            ' unlike RptVoucherDetails, which starts hidden.
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlDivContentList() As HtmlGenericControl
            ' The result container. A max-height of 94% with overflow auto gives the lists their
            ' own scroll area inside the panel.
            Dim __ctrl As HtmlGenericControl = New HtmlGenericControl("div")
            Me.DivContentList = __ctrl
            __ctrl.TemplateControl = Me
            __ctrl.ID = "DivContentList"
            CType(__ctrl, IAttributeAccessor).SetAttribute("style", "max-height: 94%; overflow: auto;")
            Dim voucherRepeater, voucherRepeaterNew As Repeater
            Dim parser As IParserAccessor = CType(__ctrl, IParserAccessor)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    " & vbCrLf & "                    "))
            ' Both repeaters sit in this div in this order. A repeater that is hidden or has no
            ' items contributes no markup, so only the visible one shows.
            voucherRepeater = Me.__BuildControlRptVoucherDetails()
            parser.AddParsedSubObject(voucherRepeater)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
            voucherRepeaterNew = Me.__BuildControlRptVoucerDetailsNew()
            parser.AddParsedSubObject(voucherRepeaterNew)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                "))
            Return __ctrl
        End Function

        ''' <summary>
        ''' Content template of UpdatePanel1. Every control added here is rebuilt and rerendered on
        ''' partial postbacks from inside the panel, including the filters and both result lists.
        ''' </summary>
        <DebuggerNonUserCode()>
        Private Sub __BuildControl__control3(ByVal __ctrl As Control)
            Dim hideResultRight, status, cautionTyp, curDate As HtmlInputHidden
            Dim fileType As DropDownList
            Dim fromDate, toDate As HtmlInputText
            Dim search As HtmlInputButton
            Dim contentList As HtmlGenericControl
            Dim parser As IParserAccessor = CType(__ctrl, IParserAccessor)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            ' The four hidden inputs come first, before any resource markup, so they render at the
            ' top of the panel content.
            hideResultRight = Me.__BuildControlhidHideResultRight()
            parser.AddParsedSubObject(hideResultRight)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            status = Me.__BuildControlhidStatus()
            parser.AddParsedSubObject(status)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            cautionTyp = Me.__BuildControlhidCautionTyp()
            parser.AddParsedSubObject(cautionTyp)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            curDate = Me.__BuildControlhidcurdate()
            parser.AddParsedSubObject(curDate)
            ' Resource slice at 3552 with length 887. 3552+887 = 4439, which is exactly where the
            ' next slice, placed after the dropdown, begins.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(3552, 887, True))
            fileType = Me.__BuildControlddlXMLFileType()
            parser.AddParsedSubObject(fileType)
            ' The slice from 4439 with length 396 ends at 4835, where the slice after the
            ' from-date box starts.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(4439, 396, True))
            fromDate = Me.__BuildControltxtFrmDate()
            parser.AddParsedSubObject(fromDate)
            ' The slice from 4835 with length 379 ends at 5214, the start of the slice placed
            ' after the search button.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(4835, 379, True))
            toDate = Me.__BuildControltxtToDate()
            parser.AddParsedSubObject(toDate)
            ' An inline literal closes the to-date cell, adds an empty cell and opens a 10%-wide
            ' cell for the search button.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        </td>" & vbCrLf & "                                        <td>" & vbCrLf & "                                        </td>" & vbCrLf & "                                        <td style=""width: 10%;"">" & vbCrLf & "                                            "))
            search = Me.__BuildControlbtnSearch()
            parser.AddParsedSubObject(search)
            ' The slice from 5214 with length 257 ends at 5471, which is where the footer slice
            ' used by the form builder starts.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(5214, 257, True))
            contentList = Me.__BuildControlDivContentList()
            parser.AddParsedSubObject(contentList)
            ' divNoData is plain static markup, not a server control, so no field refers to it. It
            ' stays hidden unless its display style is changed on the client.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                <div class=""cssNoContent"" id=""divNoData"" style=""margin-top: 59px; display: none"">" & vbCrLf & "                    No Result Found !</div>" & vbCrLf & "            </div>" & vbCrLf & "        "))
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControlUpdatePanel1() As UpdatePanel
            Dim __ctrl As UpdatePanel = New UpdatePanel()
            Me.UpdatePanel1 = __ctrl
            ' The panel's content is built through __BuildControl__control3 when the panel
            ' instantiates its template, and UpdateProgress1 refers to this panel by the ID set
            ' next.
            __ctrl.ContentTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control3))
            __ctrl.ID = "UpdatePanel1"
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlcmbTallyCompany() As DropDownList
            Dim __ctrl As DropDownList = New DropDownList()
            ' Created without items and without a TemplateControl assignment. It sits outside
            ' UpdatePanel1, so partial postbacks from the panel do not rerender it.
            Me.cmbTallyCompany = __ctrl
            __ctrl.ApplyStyleSheetSkin(Me)
            __ctrl.ID = "cmbTallyCompany"
            ' The attribute name is spelled Style. HTML attribute names are case-insensitive, so
            ' browsers apply it as the inline style.
            CType(__ctrl, IAttributeAccessor).SetAttribute("Style", "width: 100%;")
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlbtnXMLGenerate() As HtmlInputButton
            Dim __ctrl As HtmlInputButton = New HtmlInputButton()
            Me.btnXMLGenerate = __ctrl
            ' Outside UpdatePanel1, and type=button does not submit the form on its own. Any
            ' server round trip from it depends on script or on a server click handler.
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "button")
            __ctrl.ID = "btnXMLGenerate"
            CType(__ctrl, IAttributeAccessor).SetAttribute("style", "top: 0px;")
            __ctrl.Value = "Generate Tally XML"
            CType(__ctrl, IAttributeAccessor).SetAttribute("class", "NewButton BtnStyle")
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlbtnClose() As HtmlInputButton
            Dim __ctrl As HtmlInputButton = New HtmlInputButton()
            Me.btnClose = __ctrl
            ' Also type=button outside the panel. Its behaviour depends on script or on a server
            ' click handler, like btnXMLGenerate.
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "button")
            __ctrl.ID = "btnClose"
            CType(__ctrl, IAttributeAccessor).SetAttribute("style", "top: 0px;")
            __ctrl.Value = "Close"
            CType(__ctrl, IAttributeAccessor).SetAttribute("class", "NewButton BtnStyle")
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlDischargeRequest() As HtmlForm
            Dim __ctrl As HtmlForm = New HtmlForm()
            ' The page's only server form, stored in the inherited DischargeRequest field. Every
            ' server control of the page is placed inside it.
            Me.DischargeRequest = __ctrl
            __ctrl.ID = "DischargeRequest"
            Dim scriptManager As ScriptManager
            Dim progress As UpdateProgress
            Dim panel As UpdatePanel
            Dim tallyCompany As DropDownList
            Dim generateButton, closeButton As HtmlInputButton
            Dim parser As IParserAccessor = CType(__ctrl, IParserAccessor)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            ' Added first because the UpdateProgress and UpdatePanel that follow require a script
            ' manager earlier on the page.
            scriptManager = Me.__BuildControlScriptManager1()
            parser.AddParsedSubObject(scriptManager)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            progress = Me.__BuildControlUpdateProgress1()
            parser.AddParsedSubObject(progress)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            panel = Me.__BuildControlUpdatePanel1()
            parser.AddParsedSubObject(panel)
            ' Inline markup opens the fixed footer bar pinned to the bottom of the window, holding
            ' the company list in a 30% column and the buttons in a 70% column.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <div class=""ToolDiv"" style=""height: 27px; position: fixed; background-color: rgba(205, 205, 205, 0.63);" & vbCrLf & "        bottom: -4px; left: 0px; width: 100%; padding: 10px; text-align: right;"">" & vbCrLf & "        <div style=""width: 30%; float: left;"">" & vbCrLf & "            "))
            tallyCompany = Me.__BuildControlcmbTallyCompany()
            parser.AddParsedSubObject(tallyCompany)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        </div>" & vbCrLf & "        <div style=""width: 70%; float: left;"">" & vbCrLf & "            "))
            generateButton = Me.__BuildControlbtnXMLGenerate()
            parser.AddParsedSubObject(generateButton)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            closeButton = Me.__BuildControlbtnClose()
            parser.AddParsedSubObject(closeButton)
            ' Closing markup for the footer bar and form area, from offset 5471 with length 503.
            ' 5471+503 = 5974, where the page-level slice begins.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(5471, 503, True))
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As fainterface_tallyxmlgenerator_aspx)
            ' Turns off event validation, so posted values such as a dropdown selection are not
            ' checked against the options rendered for that control. Options added on the client
            ' are therefore accepted on postback.
            __ctrl.EnableEventValidation = False
            ' InitializeCulture runs before any control is built. The thread culture it sets is
            ' the CultureInfo.CurrentCulture that later Convert.ToString calls in the binding
            ' handlers use for numbers and serials.
            Me.InitializeCulture()
            Dim form As HtmlForm
            Dim parser As IParserAccessor = CType(__ctrl, IParserAccessor)
            ' Largest slice, from offset 5974 with length 15427, ending at 21401. It supplies all
            ' static markup that precedes the form.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(5974, 15427, True))
            form = Me.__BuildControlDischargeRequest()
            parser.AddParsedSubObject(form)
            ' Closes body and html after the form. Together with the resource slice above, it
            ' surrounds the form built by __BuildControlDischargeRequest.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
        End Sub

        <DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            ' The base setup runs before the tree is built, so the page is initialised when
            ' controls are added to it.
            MyBase.FrameworkInitialize()
            ' Must precede __BuildControlTree, because every CreateResourceBasedLiteralControl
            ' call in the tree reads its slice from this pointer.
            Me.SetStringResourcePointer(__stringResource, 0)
            ' Builds the full control tree for this instance. Each request gets fresh control
            ' objects, while the shared resource and dependencies are reused.
            Me.__BuildControlTree(Me)
            ' Attaches the cached dependency list to this instance after the tree exists.
            Me.AddWrappedFileDependencies(__fileDependencies)
        End Sub

        <DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            ' Returns a constant rather than computing a value, so every instance of this page
            ' type reports the same hash code.
            Return 471555560
        End Function

        <DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            ' Delegates straight to the base. The page lifecycle, including building the tree,
            ' postback handling, binding and rendering, runs inside that call.
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
