Imports System.IO
Imports System.Reflection
Imports TextureOptimization

''' <summary>
''' Starts 024 behind its launch check (what frmMDI_Load does once the code is accepted, without
''' showing frmMDI) and answers the program's modal dialogs from a timer, as a user would.
''' </summary>
Friend Module TextureRig
    Friend ReadOnly F As TextureOptimization.My.MyProject.MyForms = TextureOptimization.My.MyProject.Forms
    Friend ReadOnly Messages As New List(Of String)
    Friend OnDialog As Action(Of Form)
    Private ReadOnly Handled As New HashSet(Of Form)
    Private WithEvents mTimer As New Timer With {.Interval = 50}
    Private mStarted As Boolean

    Friend Function Dir() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "to024p1")
        Directory.CreateDirectory(d)
        Return d
    End Function

    Friend Sub Start()
        If mStarted Then Return
        mStarted = True
        WorkingPath = Path.Combine(Dir(), "w")
        Directory.CreateDirectory(WorkingPath)
        TempSchemeFileName = WorkingPath + "\tempScheme.scm"
        TempMapFileName = WorkingPath + "\tempMap.bmp"
        TempTextFileName = WorkingPath + "\tempText.txt"
        DefaultParametersFileName = WorkingPath + "\DefalutSettings.cfg"
        F.frmTarget.Show()
        F.frmPanel.Show()
        F.frmTexture.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>Sets the texture size and cell counts and presses Apply.</summary>
    Friend Sub Grid(ByVal sx As Double, ByVal sy As Double, ByVal nx As Integer, ByVal ny As Integer)
        Start()
        With F.frmTexture
            .TabControl1.SelectedTab = .TabPage1
            .rbOrigin1.Checked = True
            .txtSizeX.Text = CStr(sx) : .txtSizeY.Text = CStr(sy)
            .txtCellX.Text = CStr(nx) : .txtCellY.Text = CStr(ny)
            .btnApply.PerformClick()
        End With
    End Sub

    ''' <summary>Calls a private member (an event handler or a protected control method).</summary>
    Friend Function Invoke(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Dim t As Type = target.GetType()
        Do
            Dim m As MethodInfo = t.GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            If m IsNot Nothing Then Return m.Invoke(target, args)
            t = t.BaseType
        Loop
    End Function

    ''' <summary>Edits a header of a grid as the user does (double-click, type, Enter).</summary>
    Friend Sub EditHeader(ByVal g As ctrlGrid.ctrlGridView, ByVal col As Integer, ByVal row As Integer, ByVal text As String)
        Invoke(g, "EditHeader", col, row)
        CType(GetType(ctrlGrid.ctrlGridView).GetField("mHeaderEditor", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(g), TextBox).Text = text
        Invoke(g, "CommitHeaderEdit")
    End Sub

    ''' <summary>Runs a user action while the timer answers every dialog it opens.</summary>
    Friend Sub Run(ByVal action As Action)
        Handled.Clear()
        Messages.Clear()
        mTimer.Start()
        Try
            action()
        Finally
            mTimer.Stop()
            OnDialog = Nothing
        End Try
    End Sub

    Friend Sub WaitFor(ByVal done As Func(Of Boolean), Optional ByVal seconds As Integer = 60)
        Dim t As Date = Now.AddSeconds(seconds)
        While Not done() AndAlso Now < t
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    Private Sub Answer() Handles mTimer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not f.Visible OrElse Not f.Modal OrElse Not Handled.Add(f) Then Continue For
            If OnDialog IsNot Nothing AndAlso f.GetType().Assembly Is GetType(frmMDI).Assembly Then
                OnDialog(f)
            Else
                ' A message box: note its text and answer Yes or OK.
                Messages.Add(String.Join(" ", f.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                Dim b = f.Controls.OfType(Of Button).FirstOrDefault(Function(x) x.Text = "Yes" OrElse x.Text = "OK")
                If b IsNot Nothing Then b.PerformClick() Else f.Close()
            End If
        Next
    End Sub
End Module
