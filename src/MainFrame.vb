' Declares the main window form: its menus, status strip, split panels, tree view, text boxes,
' buttons and three web browser controls, plus public and private fields that hold the form's
' working state. The constructor calls InitializeComponent, which creates and lays out the
' controls, so the control fields can only be used after construction. Dispose releases the
' designer's component container and then hands off to the base Form, which disposes the child
' controls and the window handle. Because the fields are declared Public or Friend, code outside
' the form can read and change them directly.
Imports System.ComponentModel
Imports System.IO
Imports System.IO.Directory
Imports System.IO.File
Imports System.Media
Imports System.Math
Imports System.Web
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Diagnostics.Stopwatch
Imports System.Net.Mail

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainFrame
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents on each control field lets handler methods bind to its events with a Handles
    ''' clause. The designer assigns these fields inside InitializeComponent, so each one stays
    ''' Nothing until the constructor has run.
    ''' </summary>
    Friend WithEvents menuTools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents statusMessage As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents menuAnalyze As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents menuVariable As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents trvw As System.Windows.Forms.TreeView
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents project_grp As System.Windows.Forms.GroupBox
    Friend WithEvents txtdstname As System.Windows.Forms.TextBox
    Friend WithEvents lbldstfname As System.Windows.Forms.Label
    Friend WithEvents txtwkpath As System.Windows.Forms.TextBox
    Friend WithEvents lblwkpath As System.Windows.Forms.Label
    Friend WithEvents txtprojdesp As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtprojname As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtlastdate As System.Windows.Forms.TextBox
    Friend WithEvents lbllastdate As System.Windows.Forms.Label
    Friend WithEvents ToolStripSplitButton1 As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents AutomaticDesignToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PopulationSelectionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuProject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents project_save As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents project_exit As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' wb, wbr and wbd are three separate WebBrowser controls, so each keeps its own page and
    ''' navigation history. Loading content into one does not change the others.
    ''' </summary>
    Friend WithEvents wb As System.Windows.Forms.WebBrowser
    Friend WithEvents txtview As System.Windows.Forms.TextBox
    Friend WithEvents project_open As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents project_new As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents expandAll_trvw As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents menuMyAccount As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtssdname As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtnvar As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtnobs As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtssdpath As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblsaved As System.Windows.Forms.Label
    Friend WithEvents btnSaveChange As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents menuStatistics As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btncleanproject As System.Windows.Forms.Button
    Friend WithEvents project_importINI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents wbr As System.Windows.Forms.WebBrowser
    Friend WithEvents menuGraph As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents save2group1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents save2group2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cleargroup1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cleargroup2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents comparegroups As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents plotresd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents plotpred As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SwitchPlotToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents wbd As System.Windows.Forms.WebBrowser
    Friend WithEvents btnviewDatastepLst As System.Windows.Forms.Button
    Friend WithEvents btncreateDatadstHtml As System.Windows.Forms.Button
    Friend WithEvents btnviewDatadstHtml As System.Windows.Forms.Button
    Friend WithEvents btnzipProjPath As System.Windows.Forms.Button
    Friend WithEvents btnzipProjHtml As System.Windows.Forms.Button
    Friend WithEvents btnviewProjHtml As System.Windows.Forms.Button
    Friend WithEvents btncreateProjHtml As System.Windows.Forms.Button

    ''' <summary>
    ''' curLstObj and curPopSltObj are typed Object and start as Nothing, so any object can be
    ''' stored in them and their members are resolved late, at run time. dragVarToTable starts at
    ''' -1, which can never be a valid zero-based index, while curNode and curNodeChild take the
    ''' Integer default of 0.
    ''' </summary>
    Public curLstObj As Object = Nothing, curPopSltObj As Object = Nothing, curNode As Integer, curNodeChild As Integer, dragVarToTable As Integer = -1
    'dim new class of viewVariables and viewdatadist
    Private m_ChildFormNumber As Int32
    ''' <summary>
    ''' varvw and dstvw are only declared here, not created, so they hold Nothing until they are
    ''' assigned. Any use before assignment raises a NullReferenceException.
    ''' </summary>
    Public varvw As viewVariables, dstvw As viewdatadist
    'column sorter
    Public lvwColumnSorter As ListViewColumnSorter
    'open the blank method
    Public openBlank As Boolean
    'string array
    Public frmSet(100) As String
    'xls file
    Public excelExe As String = ""
    'varshow
    Private varshow As Int32
    'dim new object
    Private menuObj(7) As ToolStripMenuItem
    'dim new object to track the last opened form name
    Private curHeadline = 0
    'last dialogue activated
    Public lastActDiaglogue As Boolean
    'variables to be used in dictionary (grps and power of smoothnessS)
    Dim grp1 = "", grp2 = "", grp1upd = 0, grp2upd = 0, psmooth = 1

    ''' <summary>
    ''' InitializeComponent must stay the first statement, because it assigns every control field.
    ''' Setup code added to this constructor must come after it, or it will touch fields that are
    ''' still Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure MyBase.Dispose still runs when disposing the container throws.
        ' Without it, the form's handle and base resources would not be released.
        Try
            ' disposing is True on an explicit Dispose call and False on the finalizer path;
            ' managed objects such as the container should only be touched in the first case. The
            ' Nothing check covers a form with no designer components that needed a container.
            If disposing AndAlso components IsNot Nothing Then
                ' Disposing the container also disposes every component that was added to it
                ' during InitializeComponent.
                components.Dispose()
            End If
        Finally
            ' Passing disposing through lets the base Form dispose its child controls and destroy
            ' the window handle using the same managed-or-finalizer rule.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
