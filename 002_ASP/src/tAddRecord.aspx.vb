' Serves an ASP.NET page that lists rows of the serials table from an Access file in a paged,
' sortable grid. A session check guards it, and it lets the user show only rows with CISHU above
' zero or edit YUEFEN and SHULIANG of one chosen row in a details view. The control tree is built
' in code when the framework initializes the page, and a render delegate writes the form's
' children by position between fixed markup. Checkbox postbacks change the grid's filter and the
' visibility of the select column and details view. The details view reads its row through the
' grid's selected key, and each bound grid row is coloured from its CISHU, YUEFEN and RIQI0
' values.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
''' <summary>
''' One instance serves each request, while the shared fields below cache the string resource and
''' file dependencies for all instances.
''' </summary>
Public Class demo_taddrecord_aspx
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' These references are assigned by the __BuildControl functions during FrameworkInitialize, so
    ''' they are Nothing before that and set for every handler that runs afterwards.
    ''' </summary>
    Protected WithEvents AccessDataSource1 As Global.System.Web.UI.WebControls.AccessDataSource
    Protected WithEvents Details As Global.System.Web.UI.WebControls.AccessDataSource
    Protected WithEvents GridView1 As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents CheckRegBox As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents ShowEditBox As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents CustomerDetail As Global.System.Web.UI.WebControls.DetailsView
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Set by the first constructed instance and guards the one-time loading of the two shared
    ''' fields below.
    ''' </summary>
    Private Shared __initialized As Boolean
    ''' <summary>
    ''' The page is pointed at this resource in FrameworkInitialize, and __RenderForm1 writes slices
    ''' of it by offset and length.
    ''' </summary>
    Private Shared __stringResource As Object
    Private Shared __fileDependencies As Object

    ''' <summary>
    ''' Runs on every request before the checkbox change events, so the filter set here is already
    ''' in place when those handlers run.
    ''' </summary>
    Sub Page_Load(ByVal Sender As Object, ByVal E As EventArgs)
        ' Session values are Objects, so this comparison is late-bound, and a missing entry
        ' compares as an empty string and also redirects. Response.Redirect with one argument ends
        ' the response, so nothing below runs in that case.
        If Session("UserName") <> "user01" Then
            Response.Redirect("tManagedb.aspx")
        End If
        ' The data source keeps no filter across postbacks: set it again while the box is ticked.
        If CheckRegBox.Checked Then
            AccessDataSource1.FilterExpression = "CISHU>0"
        End If
    End Sub

    ''' <summary>
    ''' After an insert the grid is bound again so the new row appears, and the filter is set again
    ''' for that bind.
    ''' </summary>
    Sub CustomerDetail_ItemInserted(ByVal sender As Object, ByVal e As DetailsViewInsertedEventArgs)
        GridView1.DataBind()
        If CheckRegBox.Checked Then
            AccessDataSource1.FilterExpression = "CISHU>0"
        End If
    End Sub

    ''' <summary>
    ''' Runs before the insert is sent to the data source. Entries that are Nothing are left as
    ''' Nothing rather than turned into text.
    ''' </summary>
    Sub CustomerDetail_ItemInserting(ByVal sender As Object, ByVal e As DetailsViewInsertEventArgs)
        Dim i As Integer
        For i = 0 To e.Values.Count - 1
            ' Values are HTML-encoded before they are written, so text is stored in encoded form.
            ' For example, "<b>" is stored as "&lt;b&gt;". Plain digits pass through unchanged.
            If e.Values(i) IsNot Nothing Then e.Values(i) = Server.HtmlEncode(e.Values(i).ToString)
        Next
    End Sub

    ''' <summary>
    ''' After an update the grid is bound again so the changed YUEFEN or SHULIANG shows in the list.
    ''' </summary>
    Sub CustomerDetail_ItemUpdated(ByVal sender As Object, ByVal e As DetailsViewUpdatedEventArgs)
        GridView1.DataBind()
        If CheckRegBox.Checked Then
            AccessDataSource1.FilterExpression = "CISHU>0"
        End If
    End Sub

    ''' <summary>
    ''' Runs before the update command and encodes new values the same way as on insert. Keys and
    ''' OldValues are not touched, so the xlhID in the WHERE clause keeps its raw value.
    ''' </summary>
    Sub CustomerDetail_ItemUpdating(ByVal sender As Object, ByVal e As DetailsViewUpdateEventArgs)
        Dim i As Integer
        For i = 0 To e.NewValues.Count - 1
            If e.NewValues(i) IsNot Nothing Then e.NewValues(i) = Server.HtmlEncode(e.NewValues(i).ToString)
        Next
    End Sub

    ''' <summary>
    ''' Does the same rebind and refilter as the insert and update handlers.
    ''' </summary>
    Sub CustomerDetail_ItemDeleted(ByVal sender As Object, ByVal e As DetailsViewDeletedEventArgs)
        GridView1.DataBind()
        If CheckRegBox.Checked Then
            AccessDataSource1.FilterExpression = "CISHU>0"
        End If
    End Sub

    ''' <summary>
    ''' Raised after Page_Load when the edit box changes, because that box posts back on change.
    ''' </summary>
    Sub Edit_Check_Change(ByVal sender As Object, ByVal e As EventArgs)
        If ShowEditBox.Checked = True Then
            CustomerDetail.AutoGenerateEditButton = True
            ' Index 11 is the twelfth and last column added by __BuildControlGridColumns, the
            ' hidden select CommandField. Showing it lets a row be chosen, and that row's xlhID
            ' feeds the Details select parameter.
            GridView1.Columns(11).Visible = True
            CustomerDetail.Visible = True
        Else
            CustomerDetail.Visible = False
            GridView1.Columns(11).Visible = False
            CustomerDetail.AutoGenerateEditButton = False
            ' A DetailsView keeps its mode across postbacks, so leaving it in Edit would bring it
            ' back as an edit form when the box is ticked again.
            If CustomerDetail.CurrentMode = DetailsViewMode.Edit Then
                CustomerDetail.ChangeMode(DetailsViewMode.ReadOnly)
            End If
            ' With no selected row, GridView1.SelectedValue has no xlhID for Details, so the
            ' details view has no row to show until a new selection is made.
            GridView1.SelectedIndex = -1
        End If
        If CheckRegBox.Checked = True Then
            ' A selected index is a position on the current grid page, and filtered rows can sit
            ' at different positions, so the selection is dropped while the filter is on.
            GridView1.SelectedIndex = -1
            AccessDataSource1.FilterExpression = "CISHU>0"
        End If
    End Sub

    ''' <summary>
    ''' Raised after Page_Load when the registered-only box changes, through that box's
    ''' AutoPostBack.
    ''' </summary>
    Sub Reg_Check_Change(ByVal sender As Object, ByVal e As EventArgs)
        If CheckRegBox.Checked = True Then
            AccessDataSource1.FilterExpression = "CISHU>0"
        Else
            ' No filter, so every row shows, also those with a null or negative CISHU.
            AccessDataSource1.FilterExpression = ""
        End If
        ' Page_Load has set the filter already, so the grid is bound again here.
        GridView1.DataBind()
    End Sub

    ''' <summary>
    ''' Called for every grid row as it is bound, including header, footer and pager rows, which the
    ''' RowType test skips.
    ''' </summary>
    Sub IDGridView_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs)
        Dim myTimespan As System.TimeSpan
        Dim daysLeft As Integer
        If e.Row.RowType = DataControlRowType.DataRow Then
            ' If either YUEFEN or RIQI0 is DBNull, the row keeps its default colour, even when
            ' CISHU > 0. Because Or does not short-circuit, both lookups always run. A null CISHU
            ' leaves the row unmarked as registered.
            If Not (DataBinder.Eval(e.Row.DataItem, "YUEFEN").Equals(DBNull.Value) Or DataBinder.Eval(e.Row.DataItem, "RIQI0").Equals(DBNull.Value)) Then
                daysLeft = 0
                ' Eval returns Object, so the > 0 test is resolved at run time, and AndAlso keeps
                ' it from running on a DBNull value.
                If Not DataBinder.Eval(e.Row.DataItem, "CISHU").Equals(DBNull.Value) AndAlso DataBinder.Eval(e.Row.DataItem, "CISHU") > 0 Then
                    e.Row.BackColor = Drawing.Color.LightPink
                End If
                ' Uses the server's local time, and the Days property below keeps whole days only,
                ' so 61.9 elapsed days count as 61.
                myTimespan = Now - CDate(DataBinder.Eval(e.Row.DataItem, "RIQI0"))
                ' Each allowed month counts as 31 days. For example, YUEFEN 2 gives 62 days, and a
                ' RIQI0 70 days ago gives daysLeft = 62 - 70 = -8.
                daysLeft = (DataBinder.Eval(e.Row.DataItem, "YUEFEN") * 31) - (myTimespan.Days)
                ' A negative result turns the row red. Because red is set after pink, an overdue
                ' registered row shows red.
                If daysLeft < 0 Then
                    e.Row.BackColor = Drawing.Color.Red
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Every instance sets its virtual path, but only the first reads the string resource and wraps
    ''' the single file dependency, and later instances reuse the shared results.
    ''' </summary>
    Public Sub New()
        Me.AppRelativeVirtualPath = "~/demo/tAddRecord.aspx"
        If Not __initialized Then
            __stringResource = Me.ReadStringResource()
            Dim dependencies(0) As String
            dependencies(0) = "~/demo/tAddRecord.aspx"
            __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
            __initialized = True
        End If
    End Sub

    ''' <summary>
    ''' Returns the request's profile cast to the default profile type.
    ''' </summary>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As HttpApplication
        Get
            Return Me.Context.ApplicationInstance
        End Get
    End Property

    ''' <summary>
    ''' Returns a title holding one literal, which __BuildControlHead places inside the head
    ''' element.
    ''' </summary>
    Private Function __BuildControlTitle() As HtmlTitle
        Dim title As New HtmlTitle()
        Dim parser As IParserAccessor = title
        parser.AddParsedSubObject(New LiteralControl("www.softwarevendor.example"))
        Return title
    End Function

    Private Function __BuildControlHead() As HtmlHead
        Dim head As New HtmlHead("head")
        Dim title As HtmlTitle = __BuildControlTitle()
        Dim parser As IParserAccessor = head
        parser.AddParsedSubObject(title)
        Return head
    End Function

    Private Function __BuildControlAccessDataSource1() As AccessDataSource
        Dim dataSource As New AccessDataSource()
        Me.AccessDataSource1 = dataSource
        dataSource.ID = "AccessDataSource1"
        dataSource.DeleteCommand = "Delete from serials where xlhID = @xlhID"
        dataSource.DataSourceMode = SqlDataSourceMode.DataSet
        dataSource.DataFile = "App_Data/dbdemo.mdb"
        dataSource.SelectCommand = "Select * From serials"
        Return dataSource
    End Function

    Private Function __BuildControlXlhIDParameter() As ControlParameter
        Dim parameter As New ControlParameter()
        parameter.ControlID = "GridView1"
        parameter.Name = "xlhID"
        parameter.PropertyName = "SelectedValue"
        parameter.Type = TypeCode.Int32
        Return parameter
    End Function

    Private Sub __BuildControlDetailsSelectParameters(ByVal parameters As ParameterCollection)
        Dim parameter As ControlParameter = __BuildControlXlhIDParameter()
        parameters.Add(parameter)
    End Sub

    ''' <summary>
    ''' Only YUEFEN is declared here, typed Int32. The other update values come by name from the
    ''' details view's fields and key.
    ''' </summary>
    Private Function __BuildControlYuefenParameter() As Parameter
        Dim parameter As New Parameter()
        parameter.Name = "YUEFEN"
        parameter.Type = TypeCode.Int32
        Return parameter
    End Function

    Private Sub __BuildControlDetailsUpdateParameters(ByVal parameters As ParameterCollection)
        Dim parameter As Parameter = __BuildControlYuefenParameter()
        parameters.Add(parameter)
    End Sub

    ''' <summary>
    ''' A second source on the same file backs the details view. It selects the one row matching the
    ''' grid's selected key and updates two of its columns.
    ''' </summary>
    Private Function __BuildControlDetails() As AccessDataSource
        Dim dataSource As New AccessDataSource()
        Me.Details = dataSource
        dataSource.ID = "Details"
        dataSource.DataFile = "App_Data/dbdemo.mdb"
        dataSource.SelectCommand = "Select * From serials WHERE xlhID = @xlhID"
        dataSource.UpdateCommand = "UPDATE serials SET YUEFEN=@YUEFEN,SHULIANG=@SHULIANG WHERE xlhID = @xlhID"
        __BuildControlDetailsSelectParameters(dataSource.SelectParameters)
        __BuildControlDetailsUpdateParameters(dataSource.UpdateParameters)
        Return dataSource
    End Function

    Private Sub __BuildControlGridPagerSettings(ByVal settings As PagerSettings)
        settings.Mode = PagerButtons.NumericFirstLast
    End Sub

    Private Sub __BuildControlGridPagerStyle(ByVal style As TableItemStyle)
        style.BackColor = Drawing.Color.LightBlue
        style.Height = New Unit(30, UnitType.Pixel)
        style.VerticalAlign = VerticalAlign.Bottom
        style.HorizontalAlign = HorizontalAlign.Center
    End Sub

    Private Sub __BuildControlGridHeaderStyle(ByVal style As TableItemStyle)
        style.BackColor = Drawing.Color.Blue
        style.ForeColor = Drawing.Color.White
    End Sub

    Private Sub __BuildControlXlhIDHeaderStyle(ByVal style As TableItemStyle)
        style.Width = New Unit(40, UnitType.Pixel)
    End Sub

    ''' <summary>
    ''' The key column. Its SortExpression lets a header click sort by xlhID, because AllowSorting
    ''' is on and the source is in DataSet mode.
    ''' </summary>
    Private Function __BuildControlXlhIDColumn() As BoundField
        Dim field As New BoundField()
        field.DataField = "xlhID"
        field.HeaderText = "编号"
        field.SortExpression = "xlhID"
        __BuildControlXlhIDHeaderStyle(field.HeaderStyle)
        Return field
    End Function

    Private Sub __BuildControlCishuHeaderStyle(ByVal style As TableItemStyle)
        style.Width = New Unit(30, UnitType.Pixel)
    End Sub

    ''' <summary>
    ''' CISHU is the value that both the registered-only filter and the pink row colour test.
    ''' </summary>
    Private Function __BuildControlCishuColumn() As BoundField
        Dim field As New BoundField()
        field.DataField = "CISHU"
        field.HeaderText = "已注册次数"
        field.SortExpression = "CISHU"
        __BuildControlCishuHeaderStyle(field.HeaderStyle)
        Return field
    End Function

    Private Sub __BuildControlYuefenHeaderStyle(ByVal style As TableItemStyle)
        style.Width = New Unit(30, UnitType.Pixel)
    End Sub

    ''' <summary>
    ''' YUEFEN times 31 gives the allowed days in IDGridView_RowDataBound.
    ''' </summary>
    Private Function __BuildControlYuefenColumn() As BoundField
        Dim field As New BoundField()
        field.DataField = "YUEFEN"
        field.HeaderText = "允许使用月数"
        field.SortExpression = "YUEFEN"
        __BuildControlYuefenHeaderStyle(field.HeaderStyle)
        Return field
    End Function

    Private Sub __BuildControlShuliangHeaderStyle(ByVal style As TableItemStyle)
        style.Width = New Unit(30, UnitType.Pixel)
    End Sub

    Private Function __BuildControlShuliangColumn() As BoundField
        Dim field As New BoundField()
        field.DataField = "SHULIANG"
        field.HeaderText = "安装计算机数"
        field.SortExpression = "SHULIANG"
        __BuildControlShuliangHeaderStyle(field.HeaderStyle)
        Return field
    End Function

    Private Sub __BuildControlSerialItemStyle(ByVal style As TableItemStyle)
        style.HorizontalAlign = HorizontalAlign.Left
        style.Wrap = False
    End Sub

    Private Sub __BuildControlSerialHeaderStyle(ByVal style As TableItemStyle)
        style.Width = New Unit(210, UnitType.Pixel)
    End Sub

    ''' <summary>
    ''' This is the only grid column with an item style. It is left aligned and unwrapped, so each
    ''' serial stays on one line within its 210 px header width.
    ''' </summary>
    Private Function __BuildControlSerialColumn() As BoundField
        Dim field As New BoundField()
        field.DataField = "SERIAL"
        field.HeaderText = "软件序列号"
        field.SortExpression = "SERIAL"
        __BuildControlSerialItemStyle(field.ItemStyle)
        __BuildControlSerialHeaderStyle(field.HeaderStyle)
        Return field
    End Function

    Private Sub __BuildControlRiqi0HeaderStyle(ByVal style As TableItemStyle)
        style.Width = New Unit(60, UnitType.Pixel)
    End Sub

    ''' <summary>
    ''' RIQI0 is the start date for the days-left check in IDGridView_RowDataBound.
    ''' </summary>
    Private Function __BuildControlRiqi0Column() As BoundField
        Dim field As New BoundField()
        field.DataField = "RIQI0"
        field.HeaderText = "首次注册时间"
        field.SortExpression = "RIQI0"
        __BuildControlRiqi0HeaderStyle(field.HeaderStyle)
        Return field
    End Function

    Private Function __BuildControlUserdwColumn() As BoundField
        Dim field As New BoundField()
        field.DataField = "USERDW"
        field.HeaderText = "用户单位名称"
        field.SortExpression = "USERDW"
        Return field
    End Function

    Private Function __BuildControlJiqihaoColumn() As BoundField
        Dim field As New BoundField()
        field.DataField = "JIQIHAO"
        field.HeaderText = "用户机器号1"
        field.SortExpression = "JIQIHAO"
        Return field
    End Function

    Private Sub __BuildControlRiqi1HeaderStyle(ByVal style As TableItemStyle)
        style.Width = New Unit(60, UnitType.Pixel)
    End Sub

    Private Function __BuildControlRiqi1Column() As BoundField
        Dim field As New BoundField()
        field.DataField = "RIQI1"
        field.HeaderText = "上次注册时间"
        field.SortExpression = "RIQI1"
        __BuildControlRiqi1HeaderStyle(field.HeaderStyle)
        Return field
    End Function

    Private Sub __BuildControlRiqi2HeaderStyle(ByVal style As TableItemStyle)
        style.Width = New Unit(60, UnitType.Pixel)
    End Sub

    Private Function __BuildControlRiqi2Column() As BoundField
        Dim field As New BoundField()
        field.DataField = "RIQI2"
        field.HeaderText = "本次注册时间"
        field.SortExpression = "RIQI2"
        __BuildControlRiqi2HeaderStyle(field.HeaderStyle)
        Return field
    End Function

    Private Function __BuildControlIPColumn() As BoundField
        Dim field As New BoundField()
        field.DataField = "IP"
        field.HeaderText = "客户机IP地址"
        field.SortExpression = "IP"
        Return field
    End Function

    Private Sub __BuildControlSelectHeaderStyle(ByVal style As TableItemStyle)
        style.Width = New Unit(45, UnitType.Pixel)
    End Sub

    ''' <summary>
    ''' The column is created hidden, and Edit_Check_Change finds it as Columns(11), so it must stay
    ''' the twelfth column.
    ''' </summary>
    Private Function __BuildControlSelectColumn() As CommandField
        Dim field As New CommandField()
        field.Visible = False
        field.ShowSelectButton = True
        field.HeaderText = "选择"
        __BuildControlSelectHeaderStyle(field.HeaderStyle)
        Return field
    End Function

    ''' <summary>
    ''' Order matters here. Edit_Check_Change addresses the select column by index 11, so adding or
    ''' removing a column before it shifts that index.
    ''' </summary>
    Private Sub __BuildControlGridColumns(ByVal columns As DataControlFieldCollection)
        columns.Add(__BuildControlXlhIDColumn())
        columns.Add(__BuildControlCishuColumn())
        columns.Add(__BuildControlYuefenColumn())
        columns.Add(__BuildControlShuliangColumn())
        columns.Add(__BuildControlSerialColumn())
        columns.Add(__BuildControlRiqi0Column())
        columns.Add(__BuildControlUserdwColumn())
        columns.Add(__BuildControlJiqihaoColumn())
        columns.Add(__BuildControlRiqi1Column())
        columns.Add(__BuildControlRiqi2Column())
        columns.Add(__BuildControlIPColumn())
        columns.Add(__BuildControlSelectColumn())
    End Sub

    ''' <summary>
    ''' ApplyStyleSheetSkin runs before the settings below so that values set here win over the
    ''' theme's.
    ''' </summary>
    Private Function __BuildControlGridView1() As GridView
        Dim grid As New GridView()
        Me.GridView1 = grid
        grid.ApplyStyleSheetSkin(Me)
        grid.ID = "GridView1"
        grid.Width = New Unit(100, UnitType.Percentage)
        grid.AllowPaging = True
        grid.BackColor = Drawing.Color.SkyBlue
        grid.BorderColor = Drawing.Color.Black
        grid.CellPadding = 3
        grid.Font.Size = New FontUnit(New Unit(10, UnitType.Point))
        ' The header ends up blue, because this SeaGreen is replaced later by
        ' __BuildControlGridHeaderStyle.
        grid.HeaderStyle.BackColor = Drawing.Color.SeaGreen
        grid.AllowSorting = True
        grid.DataKeyNames = New String() {"xlhID"}
        grid.DataSourceID = "AccessDataSource1"
        grid.AutoGenerateColumns = False
        ' A fixed table layout makes the browser keep the pixel widths set on the column header
        ' styles.
        CType(grid, IAttributeAccessor).SetAttribute("style", "table-layout: fixed; text-align: center")
        __BuildControlGridPagerSettings(grid.PagerSettings)
        __BuildControlGridPagerStyle(grid.PagerStyle)
        __BuildControlGridHeaderStyle(grid.HeaderStyle)
        __BuildControlGridColumns(grid.Columns)
        AddHandler grid.RowDataBound, AddressOf Me.IDGridView_RowDataBound
        Return grid
    End Function

    ''' <summary>
    ''' AutoPostBack posts the page as soon as the box changes, which raises Reg_Check_Change after
    ''' Page_Load. The box starts unticked, so the grid is unfiltered on a first visit.
    ''' </summary>
    Private Function __BuildControlCheckRegBox() As CheckBox
        Dim box As New CheckBox()
        Me.CheckRegBox = box
        box.ApplyStyleSheetSkin(Me)
        box.ID = "CheckRegBox"
        box.Text = "只显示已注册记录"
        box.AutoPostBack = True
        box.Checked = False
        AddHandler box.CheckedChanged, AddressOf Me.Reg_Check_Change
        Return box
    End Function

    ''' <summary>
    ''' Posts back on change and raises Edit_Check_Change. The box starts unticked, which matches
    ''' the hidden details view and hidden select column.
    ''' </summary>
    Private Function __BuildControlShowEditBox() As CheckBox
        Dim box As New CheckBox()
        Me.ShowEditBox = box
        box.ApplyStyleSheetSkin(Me)
        box.ID = "ShowEditBox"
        box.Text = "修改允许使用月数、安装计算机数"
        box.AutoPostBack = True
        box.Checked = False
        AddHandler box.CheckedChanged, AddressOf Me.Edit_Check_Change
        Return box
    End Function

    Private Sub __BuildControlDetailRowStyle(ByVal style As TableItemStyle)
        style.BackColor = Drawing.Color.White
    End Sub

    Private Sub __BuildControlDetailAlternatingRowStyle(ByVal style As TableItemStyle)
        style.BackColor = Drawing.Color.LightGray
    End Sub

    Private Sub __BuildControlDetailEditRowStyle(ByVal style As TableItemStyle)
        style.BackColor = Drawing.Color.LightCyan
    End Sub

    Private Function __BuildControlDetailXlhIDField() As BoundField
        Dim field As New BoundField()
        field.DataField = "xlhID"
        field.HeaderText = "编号"
        field.ReadOnly = True
        Return field
    End Function

    Private Function __BuildControlDetailYuefenField() As BoundField
        Dim field As New BoundField()
        field.DataField = "YUEFEN"
        field.HeaderText = "允许使用月数"
        Return field
    End Function

    Private Function __BuildControlDetailShuliangField() As BoundField
        Dim field As New BoundField()
        field.DataField = "SHULIANG"
        field.HeaderText = "安装计算机数"
        Return field
    End Function

    Private Sub __BuildControlDetailFields(ByVal fields As DataControlFieldCollection)
        fields.Add(__BuildControlDetailXlhIDField())
        fields.Add(__BuildControlDetailYuefenField())
        fields.Add(__BuildControlDetailShuliangField())
    End Sub

    Private Sub __BuildControlDetailEmptyDataRowStyle(ByVal style As TableItemStyle)
        style.HorizontalAlign = HorizontalAlign.Center
    End Sub

    ''' <summary>
    ''' The view starts hidden, and only Edit_Check_Change shows it. Its row comes from the Details
    ''' source, and xlhID as its key supplies the WHERE value for updates.
    ''' </summary>
    Private Function __BuildControlCustomerDetail() As DetailsView
        Dim view As New DetailsView()
        Me.CustomerDetail = view
        view.ApplyStyleSheetSkin(Me)
        view.ID = "CustomerDetail"
        view.DataSourceID = "Details"
        view.Visible = False
        view.AutoGenerateRows = False
        view.AutoGenerateInsertButton = False
        view.EmptyDataText = "点击每条记录后面的'选择'按钮，可以修改该条记录的允许使用月份、安装计算机数量"
        view.DataKeyNames = New String() {"xlhID"}
        view.Width = New Unit(90, UnitType.Percentage)
        view.EmptyDataRowStyle.HorizontalAlign = HorizontalAlign.Center
        __BuildControlDetailRowStyle(view.RowStyle)
        __BuildControlDetailAlternatingRowStyle(view.AlternatingRowStyle)
        __BuildControlDetailEditRowStyle(view.EditRowStyle)
        __BuildControlDetailFields(view.Fields)
        __BuildControlDetailEmptyDataRowStyle(view.EmptyDataRowStyle)
        AddHandler view.ItemInserted, AddressOf Me.CustomerDetail_ItemInserted
        AddHandler view.ItemInserting, AddressOf Me.CustomerDetail_ItemInserting
        AddHandler view.ItemUpdated, AddressOf Me.CustomerDetail_ItemUpdated
        AddHandler view.ItemUpdating, AddressOf Me.CustomerDetail_ItemUpdating
        Return view
    End Function

    ''' <summary>
    ''' Child order is the contract with __RenderForm1, which renders Controls(0) to Controls(5) by
    ''' position: the two data sources, the grid, the two boxes, then the details view.
    ''' </summary>
    Private Function __BuildControlForm1() As HtmlForm
        Dim form As New HtmlForm()
        Me.Form1 = form
        form.ID = "Form1"
        Dim parser As IParserAccessor = form
        parser.AddParsedSubObject(__BuildControlAccessDataSource1())
        parser.AddParsedSubObject(__BuildControlDetails())
        parser.AddParsedSubObject(__BuildControlGridView1())
        parser.AddParsedSubObject(__BuildControlCheckRegBox())
        parser.AddParsedSubObject(__BuildControlShowEditBox())
        parser.AddParsedSubObject(__BuildControlCustomerDetail())
        ' With a render delegate set, the form's output is whatever __RenderForm1 writes, not its
        ' children rendered in turn.
        form.SetRenderMethodDelegate(New RenderMethod(AddressOf Me.__RenderForm1))
        Return form
    End Function

    ''' <summary>
    ''' Writes the form body from slices of the shared string resource, the current time, a fixed
    ''' notice and each child control between fixed markup.
    ''' </summary>
    Private Sub __RenderForm1(ByVal writer As HtmlTextWriter, ByVal parameterContainer As Control)
        Me.WriteUTF8ResourceString(writer, 0, 352, False)
        ' Now is written at render time, so the page shows the server clock of this request.
        writer.Write(Now)
        writer.Write(" </span>" & vbCrLf & "           <span style=""color: green"">，如果发现日期不对，请与服务器提供商联系，把服务器修改为正确日期，否则会影响用户使用软件的期限</span></span></p>" & vbCrLf & "        " & vbCrLf & vbCrLf & vbCrLf & "     " & vbCrLf & "      ")
        parameterContainer.Controls(0).RenderControl(writer)
        writer.Write(vbCrLf & "      " & vbCrLf & "      ")
        parameterContainer.Controls(1).RenderControl(writer)
        writer.Write(vbCrLf & vbCrLf & "      ")
        parameterContainer.Controls(2).RenderControl(writer)
        Me.WriteUTF8ResourceString(writer, 352, 619, False)
        parameterContainer.Controls(3).RenderControl(writer)
        writer.Write("<br />" & vbCrLf & "                    <br />" & vbCrLf & "                    ")
        parameterContainer.Controls(4).RenderControl(writer)
        writer.Write("<br />" & vbCrLf & "                    <br />" & vbCrLf & "                    <br />" & vbCrLf & "                    <br />" & vbCrLf & "                    </td>" & vbCrLf & "                        " & vbCrLf & "                <td style=""width: 70%; height: 189px"">" & vbCrLf & vbCrLf & "                      ")
        parameterContainer.Controls(5).RenderControl(writer)
        writer.Write(vbCrLf & "                    &nbsp;" & vbCrLf & "                                </td>" & vbCrLf & "            </tr>" & vbCrLf & "        </table>" & vbCrLf & "           " & vbCrLf & "    ")
    End Sub

    ''' <summary>
    ''' Builds the page's top-level controls in document order: leading markup, the head, the body
    ''' opening, the form and the closing tags, which the page then renders in that order.
    ''' </summary>
    Private Sub __BuildControlTree(ByVal page As demo_taddrecord_aspx)
        Me.InitializeCulture()
        Dim parser As IParserAccessor = page
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"" >" & vbCrLf))
        parser.AddParsedSubObject(__BuildControlHead())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "  <body style=""font-size: 12pt; text-align: left;"">" & vbCrLf & "  " & vbCrLf & " " & vbCrLf & "    "))
        parser.AddParsedSubObject(__BuildControlForm1())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "  </body>" & vbCrLf & "</html>"))
    End Sub

    ''' <summary>
    ''' The resource pointer must be set before anything renders, and the tree must exist before
    ''' postback data and events are processed. ValidateInput turns on request validation for the
    ''' form, query string and cookies when they are read later.
    ''' </summary>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        Me.SetStringResourcePointer(__stringResource, 0)
        Me.__BuildControlTree(Me)
        Me.AddWrappedFileDependencies(__fileDependencies)
        Me.Request.ValidateInput()
    End Sub

    Public Overrides Function GetTypeHashCode() As Integer
        Return -71294471
    End Function

    Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace
