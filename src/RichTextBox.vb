' Renders a framed rich-text editor as a server control and carries its HTML between server and
' browser. CreateChildControls calls CreateControlHierarhy, which registers the page-level client
' functions and builds a table with toolbar images around an empty cell; a start-up script then
' writes an editable iframe into that cell and fills it from a hidden field. Toolbar clicks call
' the shared functions with this instance's frame id, so several editors can share one page.
' OnPreRender writes Text into the hidden field and copies the frame's HTML back into it on
' submit; LoadPostData stores a changed value and RaisePostDataChangedEvent then raises
' TextChanged. The suffixes "_frame", "_framecell" and "_text" joined to ClientID tie the server
' markup and the scripts together and must agree in every place they appear.
Imports System

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.ComponentModel
Imports System.Text
Imports System.Security.Permissions

<Assembly: WebResource("Cydero.Web.RichTextEditor.bold.gif", "image/gif")> 
<Assembly: WebResource("Cydero.Web.RichTextEditor.italic.gif", "image/gif")> 
<Assembly: WebResource("Cydero.Web.RichTextEditor.under.gif", "image/gif")> 
<Assembly: WebResource("Cydero.Web.RichTextEditor.left.gif", "image/gif")> 
<Assembly: WebResource("Cydero.Web.RichTextEditor.justifyfull.gif", "image/gif")> 
<Assembly: WebResource("Cydero.Web.RichTextEditor.right.gif", "image/gif")> 
<Assembly: WebResource("Cydero.Web.RichTextEditor.face1.gif", "image/gif")> 
<Assembly: WebResource("Cydero.Web.RichTextEditor.face2.gif", "image/gif")> 
<Assembly: WebResource("Cydero.Web.RichTextEditor.face3.gif", "image/gif")> 
<Assembly: WebResource("Cydero.Web.RichTextEditor.face4.gif", "image/gif")> 
<Assembly: WebResource("Cydero.Web.RichTextEditor.face5.gif", "image/gif")> 

''' <summary>
''' The Designer attribute points the design surface at RichTextBoxDesigner, ToolboxData is the
''' markup dropped onto a page from the toolbox, and DefaultEvent makes TextChanged the handler a
''' designer double-click wires up.
''' </summary>
<DefaultProperty("CaptionText"), _
    ToolboxBitmap(GetType(RichTextBox)), _
    ToolboxData("<{0}:RichTextBox runat=""server""></{0}:RichTextBox>"), _
    Designer(GetType(Cydero.Web.RichTextEditor.Design.RichTextBoxDesigner)), _
    AspNetHostingPermission(SecurityAction.Demand, Level:=AspNetHostingPermissionLevel.Minimal), _
    AspNetHostingPermission(SecurityAction.InheritanceDemand, Level:=AspNetHostingPermissionLevel.Minimal), _
    DefaultEvent("TextChanged")> _
Public Class RichTextBox
    Inherits CompositeControl
    Implements System.Web.UI.INamingContainer
    Implements System.Web.UI.IPostBackDataHandler


#Region " Fields "
    ''' <summary>
    ''' Raised only from RaisePostDataChangedEvent, so a handler runs once per postback and only
    ''' after LoadPostData has found the posted HTML different from Text.
    ''' </summary>
    Public Event TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Pixel height of the top and bottom border rows, and of the four corner cells.
    ''' </summary>
    Private _TopAndBotFrameHeight As Integer = 10
    ''' <summary>
    ''' Pixel width of the left and right border columns, and of the four corner cells.
    ''' </summary>
    Private _LeftAndRightFrameWidth As Integer = 10
    ''' <summary>
    ''' Pixel height of the toolbar row and of each toolbar image.
    ''' </summary>
    Private _FormatButtonLineHeight As Integer = 24
    ''' <summary>
    ''' Pixel width of each toolbar image; the toolbar holds eleven images, so it needs 11 × 24 =
    ''' 264 pixels before the row starts to squeeze them.
    ''' </summary>
    Private _FormatOneButtonWidth As Integer = 24
    ''' <summary>
    ''' Pixel height of the editing row; the iframe is written at 100% height into that row's cell,
    ''' so with the defaults the whole frame is 10 + 24 + 50 + 10 = 94 pixels tall.
    ''' </summary>
    Private _TextBoxLineHeight As Integer = 50
    Private _SmileButtonLineHeight As Integer = 16
    Private _SmileOneButtonWidth As Integer = 16
    ''' <summary>
    ''' Background colour shared by every border and corner cell, which is what draws the frame.
    ''' </summary>
    Private _FrameColor As Color = Color.Gray
    ''' <summary>
    ''' CSS cursor value each toolbar image sets on itself in its onmouseover handler.
    ''' </summary>
    Private cursortypeover As String = "hand"
    ''' <summary>
    ''' Empty value written on mouseout, which clears the inline cursor so the image falls back to
    ''' whatever the stylesheet gives it.
    ''' </summary>
    Private cursortypeout As String = ""
#End Region

#Region " Properties "
    ''' <summary>
    ''' The editor's HTML, kept in view state. The frame starts with it, and a postback that
    ''' changes it raises TextChanged.
    ''' </summary>
    Public Property Text() As String
        Get
            ' View state holds Nothing until Text is first set, so the If operator turns that into
            ' an empty string and callers never see Nothing from the getter.
            Return If(CStr(ViewState("Text")), "")
        End Get
        Set(ByVal Value As String)
            ' Setting Nothing is accepted and stored; the getter still reads it back as an empty
            ' string.
            ViewState("Text") = Value
        End Set
    End Property
    ''' <summary>
    ''' The style overrides from here to Font only pass through to the base class; the attributes
    ''' hide them from the property grid and keep themes from setting them, while code can still
    ''' read and write them.
    ''' </summary>
    <System.Web.UI.Themeable(False), _
    Browsable(False)> _
    Public Overrides Property BorderColor() As Color
        Get
            Return MyBase.BorderColor
        End Get
        Set(ByVal Value As Color)
            MyBase.BorderColor = Value
        End Set
    End Property
    <System.Web.UI.Themeable(False), _
    Browsable(False)> _
    Public Overrides Property BorderStyle() As System.Web.UI.WebControls.BorderStyle
        Get
            Return MyBase.BorderStyle
        End Get
        Set(ByVal Value As System.Web.UI.WebControls.BorderStyle)
            MyBase.BorderStyle = Value
        End Set
    End Property
    <System.Web.UI.Themeable(False), _
    Browsable(False)> _
    Public Overrides Property BorderWidth() As System.Web.UI.WebControls.Unit
        Get
            Return MyBase.BorderWidth
        End Get
        Set(ByVal Value As System.Web.UI.WebControls.Unit)
            MyBase.BorderWidth = Value
        End Set
    End Property
    <System.Web.UI.Themeable(False), _
    Browsable(False)> _
    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            MyBase.BackColor = Value
        End Set
    End Property
    <System.Web.UI.Themeable(False), _
    Browsable(False)> _
    Public Overrides Property ForeColor() As System.Drawing.Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            MyBase.ForeColor = Value
        End Set
    End Property
    <System.Web.UI.Themeable(False), _
    Browsable(False)> _
    Public Overrides Property Height() As System.Web.UI.WebControls.Unit
        Get
            Return MyBase.Height
        End Get
        Set(ByVal Value As System.Web.UI.WebControls.Unit)
            MyBase.Height = Value
        End Set
    End Property
    <System.Web.UI.Themeable(False), _
    Browsable(False)> _
    Public Overrides Property Width() As System.Web.UI.WebControls.Unit
        Get
            Return MyBase.Width
        End Get
        Set(ByVal Value As System.Web.UI.WebControls.Unit)
            MyBase.Width = Value
        End Set
    End Property
    ''' <summary>
    ''' CssClass is the one style member left open to themes, so a skin can restyle the control
    ''' through a class name.
    ''' </summary>
    <System.Web.UI.Themeable(True)> _
    Public Overrides Property CssClass() As String
        Get
            Return MyBase.CssClass
        End Get
        Set(ByVal Value As String)
            MyBase.CssClass = Value
        End Set
    End Property
    ''' <summary>
    ''' Read-only, so font settings are changed through the returned FontInfo rather than by
    ''' assigning a new one.
    ''' </summary>
    <System.Web.UI.Themeable(False), _
    Browsable(False)> _
    Public Overrides ReadOnly Property Font() As System.Web.UI.WebControls.FontInfo
        Get
            Return MyBase.Font
        End Get
    End Property
#End Region

#Region " Methods "

    ''' <summary>
    ''' Builds the whole child tree: an outer one-cell table holding a panel, and inside it a 4-row
    ''' by 3-column table whose outer ring of cells draws the frame. It reads Page for script
    ''' registration and resource URLs, so it can only run once the control sits on a page.
    ''' </summary>
    Protected Sub CreateControlHierarhy()
        ' Registers the client functions that the onclick handlers added below call by name, every
        ' time the tree is built.
        Me.WriteScriptToPage()

        'TEXTBOX
        Dim tbl As New Table
        With tbl
            .BorderWidth = 0
            .CellPadding = 0
            .CellSpacing = 0
            ' The outer table fills its container's width; the inner table does the same inside
            ' the panel, so the frame stretches with the page.
            .Width = Unit.Percentage(100)
        End With

        Dim row As TableRow
        Dim cell As TableCell
        Dim htmlPanel As Panel

        'Container Cell
        row = New TableRow
        tbl.Rows.Add(row)
        cell = New TableCell
        ' Inside this control's naming container this id becomes part of the rendered client id;
        ' no script here looks it up.
        cell.ID = "ContainerCell"
        row.Cells.Add(cell)

        htmlPanel = New Panel
        With htmlPanel
            .DefaultButton = ""
        End With
        cell.Controls.Add(htmlPanel)
        'END Container Cell

        'Inner Container Cell
        Dim tbl2 As New Table
        With tbl2
            .BorderWidth = 0
            .CellPadding = 0
            .CellSpacing = 0
            .Width = Unit.Percentage(100)
        End With
        ' The framed layout is nested inside the panel, so it is rendered within the outer cell
        ' rather than beside it.
        htmlPanel.Controls.Add(tbl2)

        Dim row2 As TableRow

        Dim rowTextBox As TableRow

        Dim btnI As System.Web.UI.WebControls.Image
        Dim btniSrc As String

        Dim btnUnderline As System.Web.UI.WebControls.Image
        Dim btnUnderlineSrc As String

        ' First inner row is the top border: corner, stretching border cell, corner.
        row2 = New TableRow
        tbl2.Rows.Add(row2)

        'Left corner cell
        Dim cellCorn1 As New TableCell
        With cellCorn1
            ' Corners take the column width from the side borders and the row height from the top
            ' border, so with the defaults each is a 10 × 10 pixel square.
            .Width = Unit.Pixel(_LeftAndRightFrameWidth)
            .Height = Unit.Pixel(_TopAndBotFrameHeight)
            .BackColor = Me._FrameColor
        End With
        row2.Cells.Add(cellCorn1)
        'END Left corner cell

        'Top frame cell
        Dim cellFrame1 As New TableCell
        With cellFrame1
            .Height = Unit.Pixel(_TopAndBotFrameHeight)
            .BackColor = Me._FrameColor
        End With
        row2.Cells.Add(cellFrame1)
        'End Top frame cell

        'Right corner cell
        Dim cellCorn2 As New TableCell
        With cellCorn2
            .Width = Unit.Pixel(_LeftAndRightFrameWidth)
            .Height = Unit.Pixel(_TopAndBotFrameHeight)
            .BackColor = Me._FrameColor
        End With
        row2.Cells.Add(cellCorn2)
        'END Right corner cell

        row = New TableRow
        ' Second inner row holds the toolbar, between the left and right border cells.
        tbl2.Rows.Add(row)


        'Left frame cell
        Dim cellFrame2 As New TableCell
        With cellFrame2
            .Width = Unit.Pixel(_LeftAndRightFrameWidth)
            .Height = Unit.Pixel(_FormatButtonLineHeight)
            .BackColor = Me._FrameColor
        End With
        row.Cells.Add(cellFrame2)
        'END Left Frame cell

        'Format Bar Cell
        Dim cellFormatBar As New TableCell
        With cellFormatBar
            .Height = Unit.Pixel(_FormatButtonLineHeight)
            ' Images are added inline into this one cell, so they line up left to right in the
            ' order they are added below.
            .HorizontalAlign = HorizontalAlign.Left
        End With
        row.Cells.Add(cellFormatBar)
        'End Format Bar Cell

        'Кнопка BOLD
        Dim btnBold As New System.Web.UI.WebControls.Image
        Dim btnBoldSrc As String
        ' Resource name must match one of the WebResource declarations at the top of the file
        ' character for character, or the generated URL has no resource behind it.
        btnBoldSrc = "Cydero.Web.RichTextEditor.bold.gif"
        With btnBold
            .Width = Unit.Pixel(_FormatOneButtonWidth)
            .Height = Unit.Pixel(_FormatButtonLineHeight)
            .ImageUrl = Page.ClientScript.GetWebResourceUrl(Me.GetType, btnBoldSrc)
            ' Must match a function name emitted by WriteScriptToPage. The argument is this
            ' control's frame id, so each instance's buttons act on its own frame.
            .Attributes.Add("onclick", "setBold('" & Me.ClientID & "_frame')")
            ' The cursor value is written into a quoted script string, so a value containing a
            ' single quote would break the handler.
            .Attributes("onmouseover") = "this.style.cursor='" & Me.cursortypeover & "';"
            .Attributes("onmouseout") = "this.style.cursor='" & Me.cursortypeout & "';"
        End With
        cellFormatBar.Controls.Add(btnBold)
        'END "BOLD"


        'Кнопка ITALIC
        btnI = New System.Web.UI.WebControls.Image
        btniSrc = "Cydero.Web.RichTextEditor.italic.gif"
        With btnI
            .Width = Unit.Pixel(_FormatOneButtonWidth)
            .Height = Unit.Pixel(_FormatButtonLineHeight)
            .ImageUrl = Page.ClientScript.GetWebResourceUrl(Me.GetType, btniSrc)
            ' Same pattern as the bold image; only the client function name and the image resource
            ' change.
            .Attributes.Add("onclick", "setItal('" & Me.ClientID & "_frame')")
            .Attributes("onmouseover") = "this.style.cursor='" & Me.cursortypeover & "';"
            .Attributes("onmouseout") = "this.style.cursor='" & Me.cursortypeout & "';"
        End With
        cellFormatBar.Controls.Add(btnI)
        'END "Italic"

        'Кнопка UnderLine
        btnUnderline = New System.Web.UI.WebControls.Image
        btnUnderlineSrc = "Cydero.Web.RichTextEditor.under.gif"
        With btnUnderline
            .Width = Unit.Pixel(_FormatOneButtonWidth)
            .Height = Unit.Pixel(_FormatButtonLineHeight)
            .ImageUrl = Page.ClientScript.GetWebResourceUrl(Me.GetType, btnUnderlineSrc)
            ' Calls setUnder, the name generateUnderlineScript defines, for this instance's frame.
            .Attributes.Add("onclick", "setUnder('" & Me.ClientID & "_frame')")
            .Attributes("onmouseover") = "this.style.cursor='" & Me.cursortypeover & "';"
            .Attributes("onmouseout") = "this.style.cursor='" & Me.cursortypeout & "';"
        End With
        cellFormatBar.Controls.Add(btnUnderline)

        'END "UnderLine"


        'Кнопка LEFT
        Dim btnLeft As New System.Web.UI.WebControls.Image
        Dim btnLeftSrc As String
        btnLeftSrc = "Cydero.Web.RichTextEditor.left.gif"
        With btnLeft
            .Width = Unit.Pixel(_FormatOneButtonWidth)
            .Height = Unit.Pixel(_FormatButtonLineHeight)
            .ImageUrl = Page.ClientScript.GetWebResourceUrl(Me.GetType, btnLeftSrc)
            ' Calls setLeft, which runs the justifyleft command in the frame.
            .Attributes.Add("onclick", "setLeft('" & Me.ClientID & "_frame')")
            .Attributes("onmouseover") = "this.style.cursor='" & Me.cursortypeover & "';"
            .Attributes("onmouseout") = "this.style.cursor='" & Me.cursortypeout & "';"
        End With
        cellFormatBar.Controls.Add(btnLeft)
        'END "Left"


        'Кнопка JUSTIFY
        Dim btnJustify As New System.Web.UI.WebControls.Image
        Dim btnJustifySrc As String
        btnJustifySrc = "Cydero.Web.RichTextEditor.justifyfull.gif"
        With btnJustify
            .Width = Unit.Pixel(_FormatOneButtonWidth)
            .Height = Unit.Pixel(_FormatButtonLineHeight)
            .ImageUrl = Page.ClientScript.GetWebResourceUrl(Me.GetType, btnJustifySrc)
            ' The client function here is named justifyFull, not set-something, and the onclick
            ' must use that exact name.
            .Attributes.Add("onclick", "justifyFull('" & Me.ClientID & "_frame')")
            .Attributes("onmouseover") = "this.style.cursor='" & Me.cursortypeover & "';"
            .Attributes("onmouseout") = "this.style.cursor='" & Me.cursortypeout & "';"
        End With
        cellFormatBar.Controls.Add(btnJustify)
        'END "JUSTIFY"


        'Кнопка RIGHT
        Dim btnRight As New System.Web.UI.WebControls.Image
        Dim btnRightSrc As String
        btnRightSrc = "Cydero.Web.RichTextEditor.right.gif"
        With btnRight
            .Width = Unit.Pixel(_FormatOneButtonWidth)
            .Height = Unit.Pixel(_FormatButtonLineHeight)
            .ImageUrl = Page.ClientScript.GetWebResourceUrl(Me.GetType, btnRightSrc)
            ' Calls setRight, which runs the justifyright command in the frame.
            .Attributes.Add("onclick", "setRight('" & Me.ClientID & "_frame')")
            .Attributes("onmouseover") = "this.style.cursor='" & Me.cursortypeover & "';"
            .Attributes("onmouseout") = "this.style.cursor='" & Me.cursortypeout & "';"
        End With
        cellFormatBar.Controls.Add(btnRight)
        'END "Right"


        'Кнопка SMILE1
        Dim btnSmile1 As New System.Web.UI.WebControls.Image
        Dim btnSmile1Src As String
        btnSmile1Src = "Cydero.Web.RichTextEditor.face1.gif"
        With btnSmile1
            .Width = Unit.Pixel(_FormatOneButtonWidth)
            .Height = Unit.Pixel(_FormatButtonLineHeight)
            .ImageUrl = Page.ClientScript.GetWebResourceUrl(Me.GetType, btnSmile1Src)
            ' this.src is the resolved web resource URL of the clicked image, so setImage inserts
            ' an img element pointing at that same resource into the frame.
            .Attributes.Add("onclick", "setImage('" & Me.ClientID & "_frame', this.src)")
            .Attributes("onmouseover") = "this.style.cursor='" & Me.cursortypeover & "';"
            .Attributes("onmouseout") = "this.style.cursor='" & Me.cursortypeout & "';"
        End With
        cellFormatBar.Controls.Add(btnSmile1)
        'END "Smile1"


        'Кнопка SMILE2
        Dim btnSmile2 As New System.Web.UI.WebControls.Image
        Dim btnSmile2Src As String
        btnSmile2Src = "Cydero.Web.RichTextEditor.face2.gif"
        With btnSmile2
            .Width = Unit.Pixel(_FormatOneButtonWidth)
            .Height = Unit.Pixel(_FormatButtonLineHeight)
            .ImageUrl = Page.ClientScript.GetWebResourceUrl(Me.GetType, btnSmile2Src)
            .Attributes.Add("onclick", "setImage('" & Me.ClientID & "_frame', this.src)")
            .Attributes("onmouseover") = "this.style.cursor='" & Me.cursortypeover & "';"
            .Attributes("onmouseout") = "this.style.cursor='" & Me.cursortypeout & "';"
        End With
        cellFormatBar.Controls.Add(btnSmile2)
        'END "Smile2"

        'Кнопка SMILE3
        Dim btnSmile3 As New System.Web.UI.WebControls.Image
        Dim btnSmile3Src As String
        btnSmile3Src = "Cydero.Web.RichTextEditor.face3.gif"
        With btnSmile3
            .Width = Unit.Pixel(_FormatOneButtonWidth)
            .Height = Unit.Pixel(_FormatButtonLineHeight)
            .ImageUrl = Page.ClientScript.GetWebResourceUrl(Me.GetType, btnSmile3Src)
            .Attributes.Add("onclick", "setImage('" & Me.ClientID & "_frame', this.src)")
            .Attributes("onmouseover") = "this.style.cursor='" & Me.cursortypeover & "';"
            .Attributes("onmouseout") = "this.style.cursor='" & Me.cursortypeout & "';"
        End With
        cellFormatBar.Controls.Add(btnSmile3)
        'END "Smile3"

        'Кнопка SMILE4
        Dim btnSmile4 As New System.Web.UI.WebControls.Image
        Dim btnSmile4Src As String
        btnSmile4Src = "Cydero.Web.RichTextEditor.face4.gif"
        With btnSmile4
            .Width = Unit.Pixel(_FormatOneButtonWidth)
            .Height = Unit.Pixel(_FormatButtonLineHeight)
            .ImageUrl = Page.ClientScript.GetWebResourceUrl(Me.GetType, btnSmile4Src)
            .Attributes.Add("onclick", "setImage('" & Me.ClientID & "_frame', this.src)")
            .Attributes("onmouseover") = "this.style.cursor='" & Me.cursortypeover & "';"
            .Attributes("onmouseout") = "this.style.cursor='" & Me.cursortypeout & "';"
        End With
        cellFormatBar.Controls.Add(btnSmile4)
        'END "Smile4"

        'Кнопка SMILE5
        Dim btnSmile5 As New System.Web.UI.WebControls.Image
        Dim btnSmile5Src As String
        btnSmile5Src = "Cydero.Web.RichTextEditor.face5.gif"
        With btnSmile5
            .Width = Unit.Pixel(_FormatOneButtonWidth)
            .Height = Unit.Pixel(_FormatButtonLineHeight)
            .ImageUrl = Page.ClientScript.GetWebResourceUrl(Me.GetType, btnSmile5Src)
            .Attributes.Add("onclick", "setImage('" & Me.ClientID & "_frame', this.src)")
            .Attributes("onmouseover") = "this.style.cursor='" & Me.cursortypeover & "';"
            .Attributes("onmouseout") = "this.style.cursor='" & Me.cursortypeout & "';"
        End With
        cellFormatBar.Controls.Add(btnSmile5)
        'END "Smile5"

        'Right frame cell
        Dim cellFrame6 As New TableCell
        With cellFrame6
            .Height = Unit.Pixel(16)
            .Width = Unit.Pixel(_LeftAndRightFrameWidth)
            .BackColor = Me._FrameColor
        End With
        row.Cells.Add(cellFrame6)
        'END Right Frame cell

        rowTextBox = New TableRow
        ' Third inner row holds the editing area between two border cells.
        tbl2.Rows.Add(rowTextBox)

        'Left frame cell 2
        Dim cellFrame7 As New TableCell
        With cellFrame7
            .Height = Unit.Pixel(_TextBoxLineHeight)
            .Width = Unit.Pixel(_LeftAndRightFrameWidth)
            .BackColor = Me._FrameColor
            .Wrap = True
        End With
        rowTextBox.Cells.Add(cellFrame7)
        'END Left Frame cell2

        Dim cellTextBox As New TableCell
        With cellTextBox
            .Height = Unit.Pixel(_TextBoxLineHeight)
            ' With this control as the naming container, the cell renders with the id ClientID
            ' followed by "_framecell", which is the id __writeScript looks up to write the iframe
            ' into.
            .ID = "framecell"
        End With
        rowTextBox.Cells.Add(cellTextBox)

        'Right frame cell
        Dim cellFrame10 As New TableCell
        With cellFrame10
            .Height = Unit.Pixel(_TextBoxLineHeight)
            .Width = Unit.Pixel(_LeftAndRightFrameWidth)
            .BackColor = Me._FrameColor
        End With
        rowTextBox.Cells.Add(cellFrame10)
        'END Right Frame cell

        row = New TableRow
        ' Fourth inner row is the bottom border, laid out like the top row.
        tbl2.Rows.Add(row)

        'Bottom Left corner cell
        Dim cellCorn3 As New TableCell
        With cellCorn3
            .Width = Unit.Pixel(_LeftAndRightFrameWidth)
            .Height = Unit.Pixel(_TopAndBotFrameHeight)
            .BackColor = Me._FrameColor
        End With
        row.Cells.Add(cellCorn3)
        'End Bottom Left corner cell

        'Bottom frame cell
        Dim cellFrame3 As New TableCell
        With cellFrame3
            .Height = Unit.Pixel(_TopAndBotFrameHeight)
            .BackColor = Me._FrameColor
        End With
        row.Cells.Add(cellFrame3)
        'End Bottom frame cell

        'Bottom Right corner cell
        Dim cellCorn4 As New TableCell
        With cellCorn4
            .Width = Unit.Pixel(_LeftAndRightFrameWidth)
            .Height = Unit.Pixel(_TopAndBotFrameHeight)
            .BackColor = Me._FrameColor
        End With
        row.Cells.Add(cellCorn4)
        'End Bottom Right corner cell

        'add table With frames And buttons To Panel
        Me.Controls.Add(tbl)

        ' Marks the tree as built so a later EnsureChildControls call does not run
        ' CreateChildControls again and rebuild it.
        Me.ChildControlsCreated = True

    End Sub

    ''' <summary>
    ''' Registers one function per key and wraps each in script tags. Several instances on one
    ''' page still emit each block once, because the script manager ignores a repeat
    ''' registration with the same type and key. Each instance registers a start-up script that
    ''' calls __writeScript with its client ID once the form has loaded, so its frame appears
    ''' with no help from the page.
    ''' </summary>
    Protected Sub WriteScriptToPage()
        ' The function is generated with the parameter name "sender", so the emitted script begins
        ' with function __writeScript(sender).
        If Not Page.ClientScript.IsClientScriptBlockRegistered("__writeScript") Then
            Dim tempHTML As String = generateTextAreaScript("sender")
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "__writeScript", tempHTML, True)
        End If

        ' For a ClientID of ctl00_Editor1 this emits __writeScript('ctl00_Editor1');, which builds
        ' ctl00_Editor1_frame inside ctl00_Editor1_framecell. Start-up scripts are rendered near
        ' the end of the form, after the cell and the hidden field they read.
        If Not Page.ClientScript.IsStartupScriptRegistered("__writeScript" & Me.ClientID) Then
            Page.ClientScript.RegisterStartupScript(Me.GetType, "__writeScript" & Me.ClientID, "__writeScript('" & Me.ClientID & "');", True)
        End If

        ' Each remaining block defines one toolbar handler under the same name that the matching
        ' onclick attribute calls.
        If Not Page.ClientScript.IsClientScriptBlockRegistered("setImage") Then
            Dim tempHTML As String = generateSetImageScript()
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "setImage", tempHTML, True)
        End If

        If Not Page.ClientScript.IsClientScriptBlockRegistered("setBold") Then
            Dim tempHTML As String = generateBoldScript()
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "setBold", tempHTML, True)
        End If

        If Not Page.ClientScript.IsClientScriptBlockRegistered("setItal") Then
            Dim tempHTML As String = generateItalicScript()
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "setItal", tempHTML, True)
        End If

        If Not Page.ClientScript.IsClientScriptBlockRegistered("setUnder") Then
            Dim tempHTML As String = generateUnderlineScript()
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "setUnder", tempHTML, True)
        End If

        If Not Page.ClientScript.IsClientScriptBlockRegistered("setLeft") Then
            Dim tempHTML As String = generateLeftScript()
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "setLeft", tempHTML, True)
        End If

        If Not Page.ClientScript.IsClientScriptBlockRegistered("justifyFull") Then
            Dim tempHTML As String = generateJustifyScript()
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "justifyFull", tempHTML, True)
        End If

        If Not Page.ClientScript.IsClientScriptBlockRegistered("setRight") Then
            Dim tempHTML As String = generateRightScript()
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "setRight", tempHTML, True)
        End If

    End Sub

    ''' <summary>
    ''' senderName is spliced into the script as a JavaScript identifier and used as the client id,
    ''' so it must be a valid identifier name, not a quoted value.
    ''' </summary>
    Protected Function generateTextAreaScript(ByVal senderName As String) As String
        Dim sb As New StringBuilder()

        With sb

            ' The function takes the control's client id and derives every element id it needs
            ' from it.
            .AppendLine("function __writeScript(" & senderName & ") {")
            ' Every generated function addresses the editor frame by the frameId it is given:
            ' the control's client ID followed by "_frame". That id and name must stay
            ' identical in the markup and in all of the scripts.
            .AppendLine("var frameId = " & senderName & " + '_frame';")
            ' The iframe gets both id and name set to frameId because the non-matching browser
            ' branch below finds it through frames[frameId], which looks frames up by name.
            .AppendLine("var newHTML =""<iframe scrolling='no' frameborder='no' src='#' id='"" + frameId + ""' name='"" + frameId + ""' width='100%' height='100%'></iframe><br/>""")
            ' Replaces whatever the cell held, so calling __writeScript again for the same id
            ' throws away the current frame and its unsaved edits.
            .AppendLine("document.getElementById(" & senderName & " + '_framecell').innerHTML = newHTML")
            ' Branches on a substring of the lower-cased user-agent string; that one test picks
            ' which DOM properties every generated function uses to reach the frame's window and
            ' document.
            .AppendLine("var isGecko = navigator.userAgent.toLowerCase().indexOf('gecko') != -1;")
            ' One branch takes the iframe element and the other takes the window object from the
            ' frames collection, so the next two lines read different properties in each branch to
            ' reach the same window and document.
            .AppendLine("var iframe = (isGecko) ? document.getElementById(frameId) : frames[frameId];")
            .AppendLine("var iWin = (isGecko) ? iframe.contentWindow : iframe.window;")
            .AppendLine("var iDoc = (isGecko) ? iframe.contentDocument : iframe.document;")
            ' Opening, writing and closing gives the frame a document of its own holding the
            ' Text from the hidden field, so designMode is then set on that document.
            .AppendLine("iDoc.open(); iDoc.write(document.getElementById(" & senderName & " + '_text').value); iDoc.close();")
            ' Only a missing designMode property alerts; its usual value is the non-empty string
            ' 'off', which counts as true, so execution moves on to the else.
            .AppendLine("if (!iDoc.designMode) alert('Визуальный режим редактирования не поддерживается Вашим браузером');")
            ' The two branches write the value in different letter case; the branch taken follows
            ' the same user-agent test as above.
            .AppendLine("else iDoc.designMode = (isGecko) ? 'on' : 'On';")
            ' Focusing the frame's window leaves the cursor in the editing area as soon as the
            ' page has loaded.
            .AppendLine("iWin.focus();")
            .AppendLine("}")

        End With

        ' Returned without script tags; the true argument to RegisterClientScriptBlock adds them.
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Builds setImage(frameId, url), which reaches the frame the same way as __writeScript and
    ''' inserts an image at the current selection.
    ''' </summary>
    Protected Function generateSetImageScript() As String
        Dim sb As New StringBuilder()


        With sb


            .AppendLine("function setImage(frameId, url){")
            .AppendLine("var isGecko = navigator.userAgent.toLowerCase().indexOf('gecko') != -1;")
            .AppendLine("var iframe = (isGecko) ? document.getElementById(frameId) : frames[frameId];")
            .AppendLine("var iWin = (isGecko) ? iframe.contentWindow : iframe.window;")
            .AppendLine("var iDoc = (isGecko) ? iframe.contentDocument : iframe.document;")
            .AppendLine("if (!iDoc.designMode) alert('Визуальный режим редактирования не поддерживается Вашим браузером');")
            .AppendLine("else iDoc.designMode = (isGecko) ? 'on' : 'On';")
            .AppendLine("iWin.focus();")
            ' InsertImage takes the URL as its value argument, so the smiley is inserted by
            ' reference to the resource URL, not copied into the HTML.
            .AppendLine("iWin.document.execCommand('InsertImage', null, url);")
            .AppendLine("}")

        End With

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Builds setBold(frameId); like every toolbar function it switches design mode on and focuses
    ''' the frame before running its command, so it works even if nothing had been clicked in the
    ''' frame yet.
    ''' </summary>
    Protected Function generateBoldScript() As String
        Dim sb As New StringBuilder()

        With sb

            .AppendLine("function setBold(frameId) {")
            .AppendLine("var isGecko = navigator.userAgent.toLowerCase().indexOf('gecko') != -1;")
            .AppendLine("var iframe = (isGecko) ? document.getElementById(frameId) : frames[frameId];")
            .AppendLine("var iWin = (isGecko) ? iframe.contentWindow : iframe.window;")
            .AppendLine("var iDoc = (isGecko) ? iframe.contentDocument : iframe.document;")
            .AppendLine("if (!iDoc.designMode) alert('Визуальный режим редактирования не поддерживается Вашим браузером');")
            .AppendLine("else iDoc.designMode = (isGecko) ? 'on' : 'On';")
            .AppendLine("iWin.focus();")
            ' Bold toggles: run it on bold text and it removes the bold instead.
            .AppendLine("iWin.document.execCommand('bold', null, '');")
            .AppendLine("}")

        End With

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Builds setItal(frameId), identical to setBold apart from the command name.
    ''' </summary>
    Protected Function generateItalicScript() As String
        Dim sb As New StringBuilder()

        With sb

            .AppendLine("function setItal(frameId) {")
            .AppendLine("var isGecko = navigator.userAgent.toLowerCase().indexOf('gecko') != -1;")
            .AppendLine("var iframe = (isGecko) ? document.getElementById(frameId) : frames[frameId];")
            .AppendLine("var iWin = (isGecko) ? iframe.contentWindow : iframe.window;")
            .AppendLine("var iDoc = (isGecko) ? iframe.contentDocument : iframe.document;")
            .AppendLine("if (!iDoc.designMode) alert('Визуальный режим редактирования не поддерживается Вашим браузером');")
            .AppendLine("else iDoc.designMode = (isGecko) ? 'on' : 'On';")
            .AppendLine("iWin.focus();")
            ' Italic toggles in the same way as bold.
            .AppendLine("iWin.document.execCommand('italic', null, '');")
            .AppendLine("}")

        End With

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Builds setUnder(frameId), identical to setBold apart from the command name.
    ''' </summary>
    Protected Function generateUnderlineScript() As String
        Dim sb As New StringBuilder()

        With sb

            .AppendLine("function setUnder(frameId) {")
            .AppendLine("var isGecko = navigator.userAgent.toLowerCase().indexOf('gecko') != -1;")
            .AppendLine("var iframe = (isGecko) ? document.getElementById(frameId) : frames[frameId];")
            .AppendLine("var iWin = (isGecko) ? iframe.contentWindow : iframe.window;")
            .AppendLine("var iDoc = (isGecko) ? iframe.contentDocument : iframe.document;")
            .AppendLine("if (!iDoc.designMode) alert('Визуальный режим редактирования не поддерживается Вашим браузером');")
            .AppendLine("else iDoc.designMode = (isGecko) ? 'on' : 'On';")
            .AppendLine("iWin.focus();")
            ' Underline toggles in the same way as bold.
            .AppendLine("iWin.document.execCommand('underline', null, '');")
            .AppendLine("}")

        End With

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Builds setLeft(frameId), identical to setBold apart from the command name.
    ''' </summary>
    Protected Function generateLeftScript() As String
        Dim sb As New StringBuilder()

        With sb

            .AppendLine("function setLeft(frameId) {")
            .AppendLine("var isGecko = navigator.userAgent.toLowerCase().indexOf('gecko') != -1;")
            .AppendLine("var iframe = (isGecko) ? document.getElementById(frameId) : frames[frameId];")
            .AppendLine("var iWin = (isGecko) ? iframe.contentWindow : iframe.window;")
            .AppendLine("var iDoc = (isGecko) ? iframe.contentDocument : iframe.document;")
            .AppendLine("if (!iDoc.designMode) alert('Визуальный режим редактирования не поддерживается Вашим браузером');")
            .AppendLine("else iDoc.designMode = (isGecko) ? 'on' : 'On';")
            .AppendLine("iWin.focus();")
            ' Alignment commands act on the block that holds the selection, not only on the
            ' selected characters.
            .AppendLine("iWin.document.execCommand('justifyleft', null, '');")
            .AppendLine("}")

        End With

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Builds justifyFull(frameId); the function name lacks the set prefix the others use.
    ''' </summary>
    Protected Function generateJustifyScript() As String
        Dim sb As New StringBuilder()

        With sb

            .AppendLine("function justifyFull(frameId) {")
            .AppendLine("var isGecko = navigator.userAgent.toLowerCase().indexOf('gecko') != -1;")
            .AppendLine("var iframe = (isGecko) ? document.getElementById(frameId) : frames[frameId];")
            .AppendLine("var iWin = (isGecko) ? iframe.contentWindow : iframe.window;")
            .AppendLine("var iDoc = (isGecko) ? iframe.contentDocument : iframe.document;")
            .AppendLine("if (!iDoc.designMode) alert('Визуальный режим редактирования не поддерживается Вашим браузером');")
            .AppendLine("else iDoc.designMode = (isGecko) ? 'on' : 'On';")
            .AppendLine("iWin.focus();")
            ' Stretches the lines of the current block to both edges.
            .AppendLine("iWin.document.execCommand('justifyfull', null, '');")
            .AppendLine("}")

        End With

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Builds setRight(frameId), identical to setBold apart from the command name.
    ''' </summary>
    Protected Function generateRightScript() As String
        Dim sb As New StringBuilder()

        With sb

            .AppendLine("function setRight(frameId) {")
            .AppendLine("var isGecko = navigator.userAgent.toLowerCase().indexOf('gecko') != -1;")
            .AppendLine("var iframe = (isGecko) ? document.getElementById(frameId) : frames[frameId];")
            .AppendLine("var iWin = (isGecko) ? iframe.contentWindow : iframe.window;")
            .AppendLine("var iDoc = (isGecko) ? iframe.contentDocument : iframe.document;")
            .AppendLine("if (!iDoc.designMode) alert('Визуальный режим редактирования не поддерживается Вашим браузером');")
            .AppendLine("else iDoc.designMode = (isGecko) ? 'on' : 'On';")
            .AppendLine("iWin.focus();")
            ' Aligns the block that holds the selection to the right.
            .AppendLine("iWin.document.execCommand('justifyright', null, '');")
            .AppendLine("}")

        End With

        Return sb.ToString()
    End Function

    ''' <summary>
    ''' The framework calls this through EnsureChildControls whenever the tree is first needed, on
    ''' first requests and on postbacks alike.
    ''' </summary>
    Protected Overrides Sub CreateChildControls()
        ' Clearing first keeps a second call from adding a second copy of the table.
        Me.Controls.Clear()

        'Called when the server control hierarchy is being created.  It is recommended that your custom control 
        'override this method to build its control tree within this method instead of CreateControlHierarchy().
        Me.CreateControlHierarhy()

        ' The tree is rebuilt fresh on every request, so any saved child view state is dropped
        ' rather than applied to the new children.
        Me.ClearChildViewState()
    End Sub

    ''' <summary>
    ''' Registers the hidden field that carries Text to the frame and, on submit, the frame's
    ''' HTML back, and asks the page to call LoadPostData on the next postback.
    ''' </summary>
    Protected Overrides Sub OnPreRender(ByVal e As System.EventArgs)
        ' The base call runs first so work it does, such as making sure child controls exist, is
        ' done before the registrations below.
        MyBase.OnPreRender(e)
        With Page
            ' No form field is named after this control's UniqueID, so without this request the
            ' page would never call LoadPostData for it.
            .RegisterRequiresPostBack(Me)
            ' Registered at render time with the current Text, so after a postback the field
            ' carries whatever LoadPostData just stored, and the editor reloads that HTML.
            .ClientScript.RegisterHiddenField(Me.ClientID & "_text", Me.Text)
            ' The key includes ClientID so each instance registers its own statement and copies
            ' its own frame. The statement reads contentWindow directly instead of using the
            ' user-agent branches the toolbar functions use.
            .ClientScript.RegisterOnSubmitStatement(Me.GetType, "__saveText" & Me.ClientID, _
                "document.getElementById('" & Me.ClientID & "_text').value = document.getElementById('" & Me.ClientID & "_frame').contentWindow.document.body.innerHTML;")
        End With
    End Sub

    ''' <summary>
    ''' Stores the posted HTML where it differs from Text, and then asks for TextChanged.
    ''' </summary>
    Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As System.Collections.Specialized.NameValueCollection) As Boolean _
        Implements System.Web.UI.IPostBackDataHandler.LoadPostData
        ' Reads the hidden field by its client-id name and does not use postDataKey; Nothing comes
        ' back when the field was not posted.
        Dim postedHTML As String = postCollection(Me.ClientID & "_text")
        ' VB string equality treats Nothing and "" as equal, so a missing field against an empty
        ' Text counts as no change and returns False.
        If postedHTML = Me.Text Then Return False
        Me.Text = postedHTML
        ' True makes the page call RaisePostDataChangedEvent later in the same request.
        Return True
    End Function

    ''' <summary>
    ''' The page calls this only for controls whose LoadPostData returned True, after all posted
    ''' data has been loaded.
    ''' </summary>
    Public Sub RaisePostDataChangedEvent() Implements System.Web.UI.IPostBackDataHandler.RaisePostDataChangedEvent
        ' Sends an empty EventArgs; handlers read the new HTML from Text.
        RaiseEvent TextChanged(Me, System.EventArgs.Empty)
    End Sub
#End Region

End Class
