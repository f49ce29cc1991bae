Imports System.Windows.Forms
Imports System.Windows.Forms.Form
Imports System.Drawing
Imports System.IO
Imports System.Math
Imports System.Windows.Forms.DataGridViewColumn
Imports System.Windows.Forms.DataGridViewCell

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmOptimization
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds an optimization setup window with a save path, a file prefix and three grids for
    ''' variables, operands and objects. The grids sit in two nested split containers, next to a
    ''' Start button. The designer code creates and places the controls, and the fields below hold
    ''' the window's state between uses. Closing the window hides the form instead of disposing it,
    ''' unless gSystemShutDown is set. On each such close, VarPool and the saved interface mode are
    ''' passed back to frmEditor2's drawer.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only on an explicit Dispose. When disposing is False,
            ' managed objects are left alone, and a container that is Nothing is skipped.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Sits in Finally so the base form is disposed even if disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtPath = New System.Windows.Forms.TextBox
        Me.btnBrowseModelFile = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.dgvVarList = New System.Windows.Forms.DataGridView
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.dgvOperand = New System.Windows.Forms.DataGridView
        Me.btnStart = New System.Windows.Forms.Button
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.dgvObject = New System.Windows.Forms.DataGridView
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtPrefix = New System.Windows.Forms.TextBox
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer
        Me.GroupBox1.SuspendLayout()
        CType(Me.dgvVarList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        CType(Me.dgvOperand, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        CType(Me.dgvObject, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Save path:"
        '
        'txtPath
        '
        Me.txtPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPath.Location = New System.Drawing.Point(83, 12)
        Me.txtPath.Name = "txtPath"
        Me.txtPath.Size = New System.Drawing.Size(151, 21)
        Me.txtPath.TabIndex = 1
        '
        'btnBrowseModelFile
        '
        Me.btnBrowseModelFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBrowseModelFile.Location = New System.Drawing.Point(240, 12)
        Me.btnBrowseModelFile.Name = "btnBrowseModelFile"
        Me.btnBrowseModelFile.Size = New System.Drawing.Size(37, 21)
        Me.btnBrowseModelFile.TabIndex = 2
        Me.btnBrowseModelFile.Text = "B"
        Me.btnBrowseModelFile.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.dgvVarList)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 62)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(267, 189)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Variables"
        '
        'dgvVarList
        '
        Me.dgvVarList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvVarList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvVarList.Location = New System.Drawing.Point(12, 25)
        Me.dgvVarList.Name = "dgvVarList"
        Me.dgvVarList.RowTemplate.Height = 24
        Me.dgvVarList.Size = New System.Drawing.Size(243, 152)
        Me.dgvVarList.TabIndex = 0
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.dgvOperand)
        Me.GroupBox2.Location = New System.Drawing.Point(14, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(368, 238)
        Me.GroupBox2.TabIndex = 4
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Operands"
        '
        'dgvOperand
        '
        Me.dgvOperand.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvOperand.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvOperand.Location = New System.Drawing.Point(14, 22)
        Me.dgvOperand.Name = "dgvOperand"
        Me.dgvOperand.RowTemplate.Height = 24
        Me.dgvOperand.Size = New System.Drawing.Size(342, 204)
        Me.dgvOperand.TabIndex = 0
        '
        'btnStart
        '
        Me.btnStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStart.Location = New System.Drawing.Point(590, 142)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(83, 37)
        Me.btnStart.TabIndex = 5
        Me.btnStart.Text = "Start"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.dgvObject)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 11)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(566, 168)
        Me.GroupBox3.TabIndex = 6
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Objects"
        '
        'dgvObject
        '
        Me.dgvObject.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvObject.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvObject.Location = New System.Drawing.Point(14, 19)
        Me.dgvObject.Name = "dgvObject"
        Me.dgvObject.RowTemplate.Height = 24
        Me.dgvObject.Size = New System.Drawing.Size(538, 136)
        Me.dgvObject.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 44)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(62, 15)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "File prefix:"
        '
        'txtPrefix
        '
        Me.txtPrefix.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPrefix.Location = New System.Drawing.Point(83, 41)
        Me.txtPrefix.Name = "txtPrefix"
        Me.txtPrefix.Size = New System.Drawing.Size(187, 21)
        Me.txtPrefix.TabIndex = 8
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.SplitContainer2)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.GroupBox3)
        Me.SplitContainer1.Panel2.Controls.Add(Me.btnStart)
        Me.SplitContainer1.Size = New System.Drawing.Size(687, 457)
        Me.SplitContainer1.SplitterDistance = 260
        Me.SplitContainer1.TabIndex = 9
        '
        'SplitContainer2
        '
        Me.SplitContainer2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.txtPrefix)
        Me.SplitContainer2.Panel1.Controls.Add(Me.btnBrowseModelFile)
        Me.SplitContainer2.Panel1.Controls.Add(Me.txtPath)
        Me.SplitContainer2.Panel1.Controls.Add(Me.GroupBox1)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.GroupBox2)
        Me.SplitContainer2.Size = New System.Drawing.Size(687, 260)
        Me.SplitContainer2.SplitterDistance = 287
        Me.SplitContainer2.TabIndex = 9
        '
        'frmOptimization
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(687, 457)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "frmOptimization"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Optimization"
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.dgvVarList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.dgvOperand, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        CType(Me.dgvObject, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.PerformLayout()
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    ''' <summary>
    ''' Declaring the controls WithEvents lets Handles clauses bind to them. Assigning a new control
    ''' to one of these fields moves those handlers to the new instance.
    ''' </summary>
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtPath As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowseModelFile As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents dgvVarList As System.Windows.Forms.DataGridView
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents dgvOperand As System.Windows.Forms.DataGridView
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents dgvObject As System.Windows.Forms.DataGridView
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtPrefix As System.Windows.Forms.TextBox
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer


    ''' <summary>
    ''' FormClosing reads this public collection and hands it to frmEditor2.CtrlDrawer1.Variables
    ''' each time the form is hidden.
    ''' </summary>
    Public VarPool As New Collection

    Private mIrrmaplist() As String
    Private mCandelalist() As String
    Private mCIEuvmaplist() As String
    Private mCIExymaplist() As String

    Private mVariables() As Double

    Private mSingleTraceDone As Boolean = False
    Private mTP As clsTPBasicClass.clsTPBasicClass

    ''' <summary>
    ''' Both paths start as the bare drive "c:". GetDefaultWorkingPath exposes only the working
    ''' path, not mSavePath.
    ''' </summary>
    Private mDefaultWorkingPath As String = "c:"
    Private mSavePath As String = "c:"
    Private mPrefix As String = ""

    Private mOpt As MathTool.clsSimplexAlgo

    Private mRunningOptimization As Boolean = False

    Private mWaitingForAbort As Boolean = False

    Private mLoaded As Boolean = False
    Private mLastInterfaceMode As ctrlDrawer.ctrlDrawer.InterfaceModes

    Private mAborted As Boolean = False
    Private mManualUpdate As Boolean = True


    ''' <summary>
    ''' Only drops this form's reference to the mTP instance; it does not dispose the instance or
    ''' recreate it.
    ''' </summary>
    Public Sub ResetTPDDE()
        mTP = Nothing
    End Sub

    Public ReadOnly Property GetDefaultWorkingPath() As String
        Get
            Return mDefaultWorkingPath
        End Get
    End Property


#Region "Managing Popup Menu"

    Private mPopupMenuOperand As ContextMenuStrip
    ''' <summary>
    ''' -1 lies outside any valid grid row index.
    ''' </summary>
    Private mCurrentMouseOnRowID As Integer = -1
    Private mPopupMenuVariable As ContextMenuStrip
    Private mCurrentMouseOnRowID_variable As Integer = -1
    Private mPopupMenuObjectScheme As ContextMenuStrip


    ''' <summary>
    ''' These arrays are declared without bounds, so each stays Nothing until some code assigns it.
    ''' Reading Length before then throws.
    ''' </summary>
    Public dgvVarListWidth() As Integer
    Public dgvOperandWidth() As Integer
    Public dgvObjectWidth() As Integer




#End Region

#Region "Setting up Optimization"




#End Region

    Private Sub frmOptimization_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' During application shutdown the close goes ahead instead of being turned into a hide.
        If gSystemShutDown Then Exit Sub
        ' Cancelling the close keeps this form instance alive and only hides it, so the grids and
        ' fields keep their contents for the next time it is shown.
        e.Cancel = True
        ' Hands the edited variables back to the drawing editor and restores the interface mode
        ' held in mLastInterfaceMode.
        frmEditor2.CtrlDrawer1.Variables = VarPool
        frmEditor2.CtrlDrawer1.InterfaceMode = mLastInterfaceMode
        Me.Visible = False


    End Sub

    ''' <summary>
    ''' Matches the 287 splitter distance that InitializeComponent gives SplitContainer2, which is
    ''' the starting width of its Panel1. Keep the two equal if the layout changes.
    ''' </summary>
    Public W0 As Integer = 287    '= SplitContainer2.Panel1
    ''' <summary>
    ''' Equals the 260 height the designer gives SplitContainer2 and SplitContainer1's splitter
    ''' distance; keep both in step when the layout changes.
    ''' </summary>
    Public H0 As Integer = 260
    Public PreScheme As String = ""

End Class
