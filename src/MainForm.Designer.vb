<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (Me._components Is Nothing) Then
                Me._components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    'Creates the form's controls and wires the handlers that the other files hold.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ColumnHeader0 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.esplora = New System.Windows.Forms.FolderBrowserDialog()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'ListView1
        '
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader0, Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.ListView1.Location = New System.Drawing.Point(12, 12)
        Me.ListView1.Size = New System.Drawing.Size(646, 320)
        Me.ListView1.View = System.Windows.Forms.View.Details
        Me.ColumnHeader0.Text = "#"
        Me.ColumnHeader1.Text = "Text"
        Me.ColumnHeader2.Text = "Extent"
        Me.ColumnHeader3.Text = "Rank"
        '
        'Label1, Label2
        '
        Me.Label1.Location = New System.Drawing.Point(12, 340)
        Me.Label1.Size = New System.Drawing.Size(646, 20)
        Me.Label1.Text = "Label1"
        Me.Label2.Location = New System.Drawing.Point(12, 362)
        Me.Label2.Size = New System.Drawing.Size(646, 20)
        Me.Label2.Text = "Label2"
        '
        'Button1, Button3, CheckBox1, CheckBox2
        '
        Me.Button1.Location = New System.Drawing.Point(12, 392)
        Me.Button1.Size = New System.Drawing.Size(100, 28)
        Me.Button1.Text = "Button1"
        Me.Button3.Location = New System.Drawing.Point(118, 392)
        Me.Button3.Size = New System.Drawing.Size(100, 28)
        Me.Button3.Text = "Button3"
        Me.CheckBox1.Location = New System.Drawing.Point(236, 396)
        Me.CheckBox1.Size = New System.Drawing.Size(100, 24)
        Me.CheckBox1.Text = "CheckBox1"
        Me.CheckBox2.Location = New System.Drawing.Point(342, 396)
        Me.CheckBox2.Size = New System.Drawing.Size(100, 24)
        Me.CheckBox2.Text = "CheckBox2"
        '
        'MainForm
        '
        Me.ClientSize = New System.Drawing.Size(670, 432)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.ListView1, Me.Label1, Me.Label2, Me.Button1, Me.Button3, Me.CheckBox1, Me.CheckBox2})
        Me.Text = "MainForm"
        AddHandler Me.Load, AddressOf Me.InitializeLayout
        AddHandler Me.Shown, AddressOf Me.OnFormShown
        AddHandler Me.Button1.Click, AddressOf Me.ProcessSelectedFiles
        AddHandler Me.Button3.Click, AddressOf Me.ProcessSelectedRecords
        AddHandler Me.CheckBox1.CheckedChanged, AddressOf Me.OnFolderModeChanged
        AddHandler Me.ListView1.ColumnClick, AddressOf Me.OnColumnClick
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader0 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents esplora As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox

    Private ReportTitle As String
    Private _fileCount As Integer
    Private StatusSuffix As String
    Private _previewImage As Image
    Private _outputName As String
    Private _outputPath As String
    Private _writer As IO.BinaryWriter
    Private _statusText As String
    Private Const NormalAttribute As UInteger = &H80UI
    Private Const ReadOnlyAttribute As UInteger = &H1UI
    Private Const HiddenAttribute As UInteger = &H2UI
    Private HasLoadedFile As Boolean
    Private LogEntries As New ArrayList
    Private _progress As Double
    Private _byteCount As Long
    Private _fileCount2 As Integer
    Private IsProcessing As Boolean
    Private _convertedCount As Integer
    Private _basePath As String
    Private _lastSearch As String
    Private _executablePath As String
    Private _lastSortedColumn As ColumnHeader
    Private _lastSortOrder As SortOrder
End Class
