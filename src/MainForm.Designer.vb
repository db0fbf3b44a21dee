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
    Private LogEntries As ArrayList
    Private _progress As Double
    Private _byteCount As Long
    Private _fileCount2 As Integer
    Private IsProcessing As Boolean
    Private _convertedCount As Integer
    Private _basePath As String
    Private _lastSearch As String
    Private _executablePath As String
    Private _lastSortedColumn As ColumnHeader
End Class
