Imports System.Drawing.Printing
Imports SellaVia.Common

''' <summary>
''' The editor window: it is the document (ILoadSave) that its LoadSave opens and saves.
''' </summary>
Public Class MainForm
    Inherits Form
    Implements ILoadSave

    ''' <summary>
    ''' Box holds the whole document. LoadFile and SaveFile move its Text, and DataChanged reports
    ''' its Modified flag.
    ''' </summary>
    Private Box As New RichTextBox With {.Dock = DockStyle.Fill}
    ''' <summary>
    ''' Rtf writes into Box, so the marked-up heading from NewFile lands in the same control that
    ''' SaveFile writes out.
    ''' </summary>
    Private Rtf As New RTFText With {.RTFBox = Box}
    Private LoadSave As LoadSave

    Public Sub New()
        Text = "SellaVia Example"
        Size = New Size(640, 480)
        Dim fileMenu As New ToolStripMenuItem("&File")
        ' Held in a variable so that this same item can sit in the menu and also be handed to
        ' LoadSave at the end of the constructor.
        Dim preview As New ToolStripMenuItem("Print pre&view...", Nothing, AddressOf PrintPreview)
        ' Open, Save and Save As are lambdas that read the LoadSave field only when clicked. By
        ' then the last line of the constructor has assigned it; here it is still Nothing.
        fileMenu.DropDownItems.AddRange(New ToolStripItem() {
            New ToolStripMenuItem("&New", Nothing, AddressOf NewFile),
            New ToolStripMenuItem("&Open...", Nothing, Sub() LoadSave.Load()),
            New ToolStripMenuItem("&Save", Nothing, Sub() LoadSave.Save()),
            New ToolStripMenuItem("Save &As...", Nothing, Sub() LoadSave.SaveAs()),
            preview,
            New ToolStripSeparator,
            New ToolStripMenuItem("E&xit", Nothing, Sub() Close())})
        Dim viewMenu As New ToolStripMenuItem("&View")
        viewMenu.DropDownItems.Add(New ToolStripMenuItem("&Structure", Nothing, AddressOf ShowStructure))
        Dim menu As New MenuStrip
        menu.Items.AddRange(New ToolStripItem() {fileMenu, viewMenu})
        ' Box is added before the menu. WinForms docks the last-added control first, so the menu
        ' takes the top edge and the filled Box gets the rest.
        Controls.Add(Box)
        Controls.Add(menu)
        MainMenuStrip = menu
        ' The recent files go below the print preview item.
        LoadSave = New LoadSave(Me, fileMenu, preview)
    End Sub

    Public Function DataChanged() As Boolean Implements ILoadSave.DataChanged
        Return Box.Modified
    End Function

    ''' <summary>
    ''' LoadSave has already set FileName when this runs, and the file's text replaces everything in
    ''' Box.
    ''' </summary>
    Public Sub LoadFile() Implements ILoadSave.LoadFile
        Box.Text = IO.File.ReadAllText(LoadSave.FileName)
        ' Clearing the flag after reading makes DataChanged report False until the user edits.
        Box.Modified = False
    End Sub

    Public Sub SaveFile() Implements ILoadSave.SaveFile
        ' Only plain Text is written, so the styling that NewFile adds to the heading is not
        ' stored in the file.
        IO.File.WriteAllText(LoadSave.FileName, Box.Text)
        Box.Modified = False
    End Sub

    Private Sub NewFile(ByVal sender As Object, ByVal e As EventArgs)
        ' The text is replaced only when SecurityQuestion returns True. On False the document and
        ' its name stay untouched.
        If LoadSave.SecurityQuestion() Then
            Rtf.Clear()
            Rtf.fOutText("</BOLD/New document/>")
            ' An empty FileName marks a document that has never been saved, and ShowStructure
            ' shows "(new document)" for it.
            LoadSave.FileName = ""
            ' Cleared after the heading is written, so the heading alone does not count as a
            ' change.
            Box.Modified = False
        End If
    End Sub

    Private Sub ShowStructure(ByVal sender As Object, ByVal e As EventArgs)
        ' Each line of Box becomes a leaf (Nothing list) under one root named after the file,
        ' which gives CompositeView a two-level tree.
        Dim lines As New List(Of TextPart)
        For Each line As String In Box.Lines
            lines.Add(New TextPart(line, Nothing))
        Next
        Dim view As New CompositeView
        view.Display(New TextPart(If(LoadSave.FileName = "", "(new document)", LoadSave.FileName), lines))
    End Sub

    Private Sub PrintPreview(ByVal sender As Object, ByVal e As EventArgs)
        Dim doc As New PrintDocument
        Dim printer As New Print_PHYSICAL
        printer.SetMarginBounds(doc)
        ' When SetMarginBounds could not measure a printer, the error is shown and no preview
        ' opens.
        If printer.InvalidPrinterException Then
            MessageBox.Show(printer.ExceptionMessage, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        Dim frame As New PageFrame With {.LogoBitmap = SystemIcons.Application.ToBitmap(),
                                         .Data_Project = New Project, .FileName = LoadSave.FileName}
        frame.Init(printer, Box.Font)
        ' page is shared by both handlers. BeginPrint resets it so that every rendering of the
        ' document starts again at page 1.
        Dim page As Integer = 0
        AddHandler doc.BeginPrint, Sub() page = 0
        AddHandler doc.PrintPage,
            Sub(s As Object, ev As PrintPageEventArgs)
                page += 1
                ' Page is set before Draw, and Draw also receives the number as text.
                frame.Page = page
                frame.Draw(ev.Graphics, page.ToString)
                For Each line As String In Box.Lines
                    frame.OutTextMultiRowf(ev.Graphics, line)
                Next
                Dim table As New Table
                ' The 2 by 2 table, 80 wide and 12 high, starts at the client left edge and at the
                ' frame's current Y, below the text just written.
                table.Init(frame.ClientBound.Left, frame.Current.Y, 80, 12, 2, 2)
                table.Draw(ev.Graphics)
                table.TextMatrix(ev.Graphics, 0, 0, "Lines")
                table.TextMatrix(ev.Graphics, 0, 1, Box.Lines.Length.ToString)
                table.TextMatrix(ev.Graphics, 1, 0, "Characters")
                table.TextMatrix(ev.Graphics, 1, 1, Box.TextLength.ToString)
                ' More pages follow while the page of the last written row (Row - 1) lies beyond
                ' the current page. For example, if that row is on page 3, pages 1 and 2 ask for
                ' more and page 3 ends the job.
                ev.HasMorePages = frame.PageOfRow(frame.Row - 1) > page
            End Sub
        ' Using disposes the dialog once the modal ShowDialog returns.
        Using dlg As New PrintPreviewDialog With {.Document = doc}
            dlg.ShowDialog(Me)
        End Using
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        ' Closing is cancelled when SecurityQuestion returns False, and nothing is saved in that
        ' case.
        If Not LoadSave.SecurityQuestion() Then
            e.Cancel = True
            Return
        End If
        ' LoadSave.SaveSettings runs before Setting.Save, which writes the store that Main loaded
        ' before this form was created.
        LoadSave.SaveSettings()
        Setting.Save()
        MyBase.OnFormClosing(e)
    End Sub

    ''' <summary>
    ''' The document as a composite: the file, then its lines.
    ''' </summary>
    Private Class TextPart
        Implements IComposite(Of TextPart)
        ''' <summary>
        ''' The text that ToString returns, and so the caption CompositeView shows for this part. A
        ''' Nothing _List marks a leaf.
        ''' </summary>
        Private _Text As String
        Private _List As List(Of TextPart)

        Public Sub New(ByVal Text As String, ByVal List As List(Of TextPart))
            _Text = Text
            _List = List
        End Sub
        Public ReadOnly Property Text() As String
            Get
                Return _Text
            End Get
        End Property
        Public ReadOnly Property List() As List(Of TextPart) Implements IComposite(Of TextPart).List
            Get
                Return _List
            End Get
        End Property
        Public Overrides Function ToString() As String
            Return _Text
        End Function
    End Class

    Private Class Project
        Implements IStructureProject
        Public ReadOnly Property PrNr() As String Implements IStructureProject.PrNr
            Get
                Return "1"
            End Get
        End Property
        ''' <summary>
        ''' Five entries. By IStructureProject, 0 to 2 go to the heading and 3 and 4 to the footer,
        ''' so the footer here is blank.
        ''' </summary>
        Public ReadOnly Property Adr() As String() Implements IStructureProject.Adr
            Get
                Return {"SellaVia example", Environment.UserName, Environment.MachineName, "", ""}
            End Get
        End Property
    End Class
End Class
