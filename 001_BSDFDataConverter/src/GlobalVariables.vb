Imports MathTool
Module GlobalVariables

    'Main data storage classes
    Public gData_Subtract As New clsSurfaceScatterData
    Public gData_Signature As New clsSurfaceScatterData
    Public gData_Origin As New clsSurfaceScatterData
    Public gData_Drawn As New clsSurfaceScatterData

    Public gData_ForbiddenChk As Boolean = False
    Public gIncAngle_INC As Double
    Public gAziAngle_INC As Double
    Public gCurrentAzimuth As Double = 0 'Default view angle, used in 2D Slice curve

    Public gData_RawDataType As clsSphereData.DataTypes = clsSphereData.DataTypes.BSDF 'Specified data storage type
    Public gData_LoadChk As Boolean = False
    Public gData_ScalingFactor As Double = 1

    ''' <summary>
    ''' None is 0, which is the default value of a SolveForCode variable.
    ''' </summary>
    Public Enum SolveForCode As Integer 'Codes used to instruct program the pattern of the code that currently will be solved
        None
        ABSO
        REFL
        TRAN
        BRDF
        BTDF
    End Enum
    Public gAngEditorUpdateFlag As Boolean = True
    Public gSpecifiedImportedDataType As clsSphereData.DataTypes = clsSphereData.DataTypes.BSDF

    Public gAnisotropicFlag As Boolean = False

    Public Enum FileFormat 'Codes of file formate used in imort and export operation
        CSV_SM
        CSV_OT
        PIDC
        LTW
        Candela
        CASI
        ALANOD
        bsdf
    End Enum
    Public gFileFormat As FileFormat = FileFormat.CSV_SM


    'Used in File Import/Export operation
    Public WithEvents gTime As New Timer
    Public gFileLoad_Path As String
    Public gFileLoad_TotalLength As Long
    Public gFileLoad_HasReadLength As Long
    Public gFileLoad_TotalFileNum As Integer
    Public gFileLoad_HasReadFileNum As Integer
    Private Sub gTime_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gTime.Tick   'Used to control the ProgressBar1
        ' Percentage of bytes read, e.g. 250 of 1000 gives 25. gFileLoad_TotalLength must be above
        ' zero, and the result must stay within the ProgressBar range, before the timer ticks.
        Dim value As Integer = CInt(gFileLoad_HasReadLength / gFileLoad_TotalLength * 100)
        frmProgressBar.ProgressBar1.Value = value
    End Sub

    'Used in WavelengthListEditor
    Public gWvList(0) As struPoint
    Public gLoadingChk As Boolean = False

    'Used in Form_SaveFile
    Public gDialogSave_ABg_Chk As Boolean = False
    Public gDialogSave_Table_Chk As Boolean = False

    Public gWorkingPath As String = "" 'Global file directory path

    Public gIncRelative_CHK As Boolean = False

    'Old
    Public gPrefBetaSampleNumber As Integer = 1000  'Set fittedABg sampling number, used in Form_import.vb and Class_clsABgCalculation.vb

    Public gPrefABgErrorScale As Integer = 0  'used in Form_BetaChart() and module modABgOptimization

    Public USformatchk As Boolean = True    'China/Europe Style file loading checking
    Public LoadedFileInEuropeanDecimalFormat As Boolean = False     'This variable only works within function GetStuBSDFPointsData_II2
End Module
