' Holds the designer-managed half of the main form class. It declares the Windows Forms controls
' that InitializeComponent builds, the form's own state fields, the constructor and Dispose. The
' state fields cover three color-wheel controls with a Boolean flag for each, an extra checkbox
' and tab control, the loaded data object, a worker thread and a residue plot updater. The
' System.Threading import is what lets RunningThread be typed as Thread. Dispose releases the
' designer's component container before passing control to the base form.
Imports System.Threading

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' These controls stay Nothing until InitializeComponent runs in the constructor. Declaring
    ''' them Friend WithEvents lets Handles clauses in the other part of this partial class attach
    ''' to their events, and keeps those handlers bound when the designer reassigns a field.
    ''' </summary>
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents CIEPlot As ctrlColorCalculator.ctrlColorCalculator
    Friend WithEvents ctrlBMP As ctrlBMPButtons.ctrlBitmapButtons
    Friend WithEvents txtINT2 As System.Windows.Forms.TextBox
    Friend WithEvents txtWV2 As System.Windows.Forms.TextBox
    Friend WithEvents txtINT1 As System.Windows.Forms.TextBox
    Friend WithEvents txtWV1 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbSetRef2 As System.Windows.Forms.CheckBox
    Friend WithEvents cbSetRef1 As System.Windows.Forms.CheckBox
    Friend WithEvents lblCCT As System.Windows.Forms.Label
    Friend WithEvents pbRainbow As System.Windows.Forms.PictureBox
    Friend WithEvents pbColorBlock As System.Windows.Forms.PictureBox
    Friend WithEvents lblRGB As System.Windows.Forms.Label
    Friend WithEvents lblCIE As System.Windows.Forms.Label
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents Tool_File As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents Tool_File_Load As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Tool_File_Save As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Tool_File_Export As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Tool_File_Exit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel3 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel4 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tcCIE As System.Windows.Forms.TabControl
    Friend WithEvents tbCIE As System.Windows.Forms.TabPage
    Friend WithEvents tbResidue As System.Windows.Forms.TabPage
    Friend WithEvents Chart2D As ControL_GraphChart2D.Chart2D
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tbAbRatio As System.Windows.Forms.TrackBar
    Friend WithEvents lblARatio As System.Windows.Forms.Label
    Friend WithEvents pbMix As System.Windows.Forms.PictureBox
    Friend WithEvents pbResidue As System.Windows.Forms.PictureBox
    Friend WithEvents lblMix As System.Windows.Forms.Label
    Friend WithEvents lblResidue As System.Windows.Forms.Label
    Friend WithEvents pbLogo As System.Windows.Forms.PictureBox
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnEvaluation As System.Windows.Forms.Button
    Friend WithEvents progEvaluation As System.Windows.Forms.ProgressBar
    Friend WithEvents rbSolveResidue As System.Windows.Forms.RadioButton
    Friend WithEvents btnSolve As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents rbSolveThickness As System.Windows.Forms.RadioButton
    Friend WithEvents rbSolveConcentration As System.Windows.Forms.RadioButton
    Friend WithEvents txtThickness As System.Windows.Forms.TextBox
    Friend WithEvents txtConcentration As System.Windows.Forms.TextBox
    Friend WithEvents txtResidueFlux As System.Windows.Forms.TextBox
    Friend WithEvents txtExEq As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents chkUserDefinedEx As System.Windows.Forms.CheckBox
    Friend WithEvents Tool_File_LoadSourceFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents Tool_Help As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents HelpTopicToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbCRI As System.Windows.Forms.TabPage
    Friend WithEvents txtMixCRI As System.Windows.Forms.TextBox
    Friend WithEvents txtSrcCRI As System.Windows.Forms.TextBox
    Friend WithEvents txtMixRefCT As System.Windows.Forms.TextBox
    Friend WithEvents btnCRI As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtSrcRefCT As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Tool_Image As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents Chart2DBG As ControL_GraphChart2D.Chart2D
    Friend WithEvents FluorescencePropertyPlotToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SrcPropertyPlotToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

#Region "Declaration"
    ''' <summary>
    ''' Created by its initializer before InitializeComponent runs. Unlike the three wheels below,
    ''' it is not declared WithEvents, so no Handles clause can bind to its events and any handlers
    ''' must be attached with AddHandler.
    ''' </summary>
    Public wbA As New ctrlwbEx
    Private WithEvents chkA As New System.Windows.Forms.CheckBox
    '--color wheels--
    Public WithEvents wbS As New ctrlwbEx

    ''' <summary>
    ''' Each PastedBgOrNot flag is paired by its suffix with one wheel (wbS, wbEm, wbEx) and starts
    ''' False, so each wheel's state is kept apart from the others.
    ''' </summary>
    Private PastedBgOrNotwbS As Boolean = False

    Public WithEvents wbEm As New ctrlwbEx

    Private PastedBgOrNotwbEm As Boolean = False

    Public WithEvents wbEx As New ctrlwbEx
    Private PastedBgOrNotwbEx As Boolean = False

    Private WithEvents tcFluo As New System.Windows.Forms.TabControl

    ''' <summary>
    ''' Holds -1 from construction until a PlotItems value is assigned, so any read must handle -1
    ''' as well as the enum's named members.
    ''' </summary>
    Private mEditingItem As PlotItems = -1

    ''' <summary>
    ''' Created by frmMain_Load and replaced by LoadFile.
    ''' </summary>
    Private mFluoData As clsData

    Private mTextManualInput As Boolean = True

    ''' <summary>
    ''' Declared without New, so it is Nothing until a Thread is assigned. Any check such as IsAlive
    ''' needs a Nothing test first.
    ''' </summary>
    Private RunningThread As Thread

    ''' <summary>
    ''' Built by its initializer, so as a WithEvents field its Handles-bound events are wired from
    ''' construction on, which is before InitializeComponent creates the designer controls.
    ''' </summary>
    Private WithEvents ResiduePlotCal As New clsResiduePlotUpdater

#End Region

    ''' <summary>
    ''' The implicit base constructor call and the field initializers above run before this body.
    ''' The wheels, checkbox, tab control and updater therefore already exist when
    ''' InitializeComponent builds the designer controls.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes MyBase.Dispose run even if disposing a contained component throws,
        ' so the base form still releases its own resources either way.
        Try
            ' disposing is False on the finalizer path, where managed objects must not be touched.
            ' components is Nothing when the designer added nothing that needs the container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
