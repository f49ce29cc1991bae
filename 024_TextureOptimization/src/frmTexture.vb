' Declares part of a Windows Forms form class: its controls, private state for a density grid,
' shape and texture map data, per-cell widths and heights, and a step counter, plus a constructor
' and disposal. The constructor runs InitializeComponent. Dispose releases the components
' container before the base form does its own cleanup.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports TextureGeneratorLib

Imports D3DGraphChart
Imports ControL_GraphChart2D.clsGraphChart2D
Imports ControL_GraphChart2D.clsMesh1
Imports System.Drawing.Drawing2D.LinearGradientMode


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmTexture
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The controls are declared WithEvents so event handlers in the class can attach to them with
    ''' Handles clauses. Each field is Nothing until it is assigned.
    ''' </summary>
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents cboSecondaryVariable As System.Windows.Forms.ComboBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents ViewTextureMapToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MDSmoothToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cboShapeType As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents cboVar As System.Windows.Forms.ComboBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtUnitX As System.Windows.Forms.TextBox
    Friend WithEvents txtUnitY As System.Windows.Forms.TextBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents txtDenEq As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents GroupBox10 As System.Windows.Forms.GroupBox
    Friend WithEvents Ctrl2DCS1 As ctrl2DCoordinateSetup.ctrl2DCS
    Friend WithEvents txtTiltAng As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents txtOrigin As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents btnGenDenbyEq As System.Windows.Forms.Button
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents chk3D As System.Windows.Forms.CheckBox
    Friend WithEvents D3DMap As D3DGraphChart.D3DGraphicChart
    Friend WithEvents txtVarDenEq As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents cboAlgoType As System.Windows.Forms.ComboBox
    Friend WithEvents dgvVar As System.Windows.Forms.DataGridView
    Friend WithEvents btnLoadVar As System.Windows.Forms.Button
    Friend WithEvents btnGenVarDen As System.Windows.Forms.Button
    Friend WithEvents txtTextureFileName As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button

    ''' <summary>
    ''' A two-dimensional grid of Double that stays Nothing until some code allocates it, so
    ''' indexing it earlier would throw.
    ''' </summary>
    Private denvalue(,) As Double
    Private ShapeInfo As clsShapeInfo  ' Shape information
    Private TextureMap As clsTextureMap  ' Texture Map information
    Private DM As clsDensityMap
    ''' <summary>
    ''' Cell widths and cell heights are kept in separate one-dimensional arrays, and nothing here
    ''' ties their lengths together.
    ''' </summary>
    Private dencellwidth() As Double
    Private dencellheight() As Double
    ''' <summary>
    ''' Starts at zero each time a form instance is created. Dim at class level makes it Private.
    ''' </summary>
    Dim mCurrentStep As Integer = 0

    ''' <summary>
    ''' InitializeComponent must run before any control field is used, because until then they are
    ''' all Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base Dispose still runs even if releasing the
        ' components throws.
        Try
            ' disposing is False on the finalizer path, where managed objects must not be touched.
            ' components is Nothing when it was never created, so both checks are needed.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
