''' <summary>
''' Globals shared by the forms of the program.
''' </summary>
Public Module Declarations

    ''' <summary>
    ''' Evaluates the $expr$ parts of the user's scheme text (frmOptimization.ExecuteScheme).
    ''' </summary>
    Public SchemeParser As New cSchemeParser

    ''' <summary>
    ''' True while the main window closes, so frmOptimization closes instead of hiding.
    ''' </summary>
    Public gSystemShutDown As Boolean = False
    ''' <summary>
    ''' True until the main window is shown, so frmOutput does not build its grid too early.
    ''' </summary>
    Public gSystemBooting As Boolean = True

    Public Xstr As String = "X"
    Public Ystr As String = "Y"

    ' Results of the last single run and of the optimisation (one column per trial).
    Public SingleRun As Boolean = False
    Public SingleRunResult(,) As Object
    Public ErrValue(,) As Double
    Public IteCnt As Integer = -1
    Public OptOperationType() As Integer
    Public CurrentSimplexOperationType As MathTool.clsSimplexAlgo.ActionTypes

    ' How the initial simplex is spread around the starting point.
    Public gInitialSimplexGeneratedByCharacterLength As Boolean = False
    Public gInitialSimplexCharacterLength As Double = 1.0
    Public gInitialSimplexRandomRangeRatio As Double = 0.5

    ''' <summary>
    ''' Path of the property database the host uses, "" when the host is not running.
    ''' </summary>
    Public ReadOnly Property TPDBPath() As String
        Get
            If Not clsTPBasicClass.clsTPBasicClass.IsSimulatorExist() Then Return ""
            Return New clsTPBasicClass.clsTPBasicClass(True, True).GetCurrentUsedSQLiteDatabasePath()
        End Get
    End Property

End Module

''' <summary>
''' The parser behind SchemeParser, with the functions a scheme may use inside $...$:
''' var("name") gives a user variable's current value, objname(id) the name of an object row,
''' and scheme("(cmd)") sends a command to the host and gives its reply.
''' </summary>
Public Class cSchemeParser
    Inherits clsParser.clsParser

    Public Delegate Function GetObjectNameProc(ByVal objID As Integer) As String
    Public Delegate Function GetUserVariableProc(ByVal varName As String) As Double

    Private mGetObjectName As GetObjectNameProc
    Private mGetUserVariable As GetUserVariableProc
    Private mReturnedValue As String = ""

    Public Event SendSchemeCommand(ByVal cmd As String)

    Public Sub SetGetObjectNameProc(ByVal proc As GetObjectNameProc)
        mGetObjectName = proc
    End Sub

    Public Sub SetGetUserVariableProc(ByVal proc As GetUserVariableProc)
        mGetUserVariable = proc
    End Sub

    ''' <summary>
    ''' The handler of SendSchemeCommand hands the host's reply back here.
    ''' </summary>
    Public Sub SetReturnedValue(ByVal value As String)
        mReturnedValue = value
    End Sub

    Protected Overrides Function IsFunctionExt(ByVal fn As String) As Boolean
        Select Case LCase(fn)
            Case "var", "objname", "scheme" : Return True
        End Select
        Return False
    End Function

    Protected Overrides Function ExecFuncExt(ByVal fn As String, ByVal v As Object) As Object
        Select Case LCase(fn)
            Case "var" : Return mGetUserVariable(CStr(v))
            Case "objname" : Return mGetObjectName(CInt(v))
            Case "scheme"
                mReturnedValue = ""
                RaiseEvent SendSchemeCommand(CStr(v))
                Return mReturnedValue
        End Select
        Return 0.0
    End Function

End Class
