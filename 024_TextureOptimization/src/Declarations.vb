''' <summary>
''' Holds the program's global state as public fields of a module, so every form and class in the
''' project reads and writes the same single copy. The SYS fields carry run settings. The TP fields
''' track the instances of clsTPBasicClass and their file names. The array fields hold
''' two-dimensional grids plus one-dimensional series. Counters, error values and timing integers
''' sit beside the grids, and a Windows Forms timer and UI values close the module. Only TPCopyNum
''' is given a starting value here, so every other field starts at its type's default.
''' </summary>
Module Declarations
#Region "SYS Related Variables"
    Public ReleaseVersion As Boolean
    Public MultipleTPAllowed As Boolean
    Public TP() As clsTPBasicClass.clsTPBasicClass
    ''' <summary>
    ''' Starts at 1, while every other Integer field in this module starts at 0.
    ''' </summary>
    Public TPCopyNum As Integer = 1
    Public TPDoneNum As Integer
    Public TPSchemeFileName() As String
    Public TPTextFileName() As String
    Public TPMapFileName() As String

    Public SYSModelName As String
    Public SYSObservePlaneName As String
    Public SYSResultFolderName As String
    Public SYSMapGrid As Point
    Public SYSFilePrefix As String
    Public SYSDistType As TextureGeneratorLib.clsDensityMap.DistributionTypes
    ''' <summary>
    ''' Members without explicit values are numbered from 0, so Fixed is 0 and Table is 1.
    ''' </summary>
    Public Enum InitDensityTypes
        Fixed
        Table
    End Enum
    Public SYSInitDensityMode As InitDensityTypes
    Public SYSSmoothingType As SmoothingTypes
    Public SYSTextureFileName As String
    Public SYSInitDensity As Double
    Public SYSMaxDensity As Double

    Public Enum TargetMapTypes
        Uniformity = 0
        Irrandiance = 1
    End Enum
    Public SYSTargetMapType As TargetMapTypes
    Public Enum SmoothingTypes
        None
        CHSmoothingFixedDensity
        CHSmoothingDynamicDensity
        YiBo
        CentralExpansion
        AdvancedCentralExpansion
    End Enum
    ''' <summary>
    ''' Only Low is given a value and the rest count up from it, so Medium is 1, High is 2 and
    ''' UltraHigh is 3.
    ''' </summary>
    Public Enum ResolutionLevels
        Low = 0
        Medium
        High
        UltraHigh
    End Enum
    Public SYSTextureSizeX As Double
    Public SYSTextureSizeY As Double
    Public SYSTextureShiftX As Double
    Public SYSTextureShiftY As Double
    Public SYSTextureYReverse As Boolean
    Public SYSTextureXReverse As Boolean
    Public SYSDataSmoothing As Boolean
    Public SYSAnalysisResolution As ResolutionLevels
    Public SYSTargetFlux As Double
    Public SYSTargetFluxObtainedBy1stIteration As Boolean
    Public SYSOptimizeTargetFlux As Boolean
    Public SYSFluxRatio As Double '= (current flux)/(target flux)
    Public SYSSmartDotVariation As Boolean
    Public Enum SecondaryVariableTypes
        Height
        Radius
    End Enum
    Public SYSSmartDotSecondaryVariable As SecondaryVariableTypes
    Public SYSSmartDotHiValue As Double
    Public SYSSmartDotLoValue As Double
    Public SYSShapeType As TextureGeneratorLib.clsShapeInfo.ShapeTypes
    Public SYSFP_UnitX As Double ' mm
    Public SYSFP_UnitY As Double ' mm
    Public SYSFP_VarID As Integer
    Public SYSShowReptile As Boolean
    Public SYSUsingWeight As Boolean
    Public SYSTF_VarID As Integer
    Public SYSTF_TextureFileName As String
    Public SYSTF_Texture As TextureGeneratorLib.clsTextureMap
    Public SYSMTinGeneratingDot As Boolean
    Public SYSMTinMDSmooth As Boolean
#End Region

#Region "TP Shared Algorithm Related Variables"
    Public Aborted As Boolean
    ''' <summary>
    ''' Array fields declared without bounds are Nothing until some code sizes them with ReDim, so
    ''' indexing one before that raises a NullReferenceException.
    ''' </summary>
    Public arrTarget(,) As Double
    Public arrCurrentValue(,) As Double
    Public arrConvertedTarget(,) As Double
    Public arrNormalizedTarget(,) As Double
    Public arrNormalizedCurrentFlux(,) As Double
    Public arrDensity(,) As Double
    Public arrNextDensity(,) As Double
    Public arrErr() As Double
    Public arrSavedFileName() As String
    Public arrTotalFlux() As Double
    Public arrOriginalData(,) As Double
    Public arrTargetWeight(,) As Double
    Public arrTargetUnused(,) As Boolean
    Public arrDensityCellWidth() As Double
    Public arrDensityCellHeight() As Double
    Public SYSDensityMap As TextureGeneratorLib.clsDensityMap
    Public TempMapFileName As String
    Public TempTextFileName As String
    Public TempSchemeFileName As String
    Public WorkingPath As String
    Public DefaultParametersFileName As String
    Public IteCnt As Integer
    Public TargetErr As Double
    Public MaxIteCnt As Integer

    Public TotalTime As Integer
    Public StartTime As Integer
    Public LastDoneTime As Integer

    ''' <summary>
    ''' Both flags start as False until some code sets them.
    ''' </summary>
    Public OptimizeDone As Boolean
    Public SingleIteDone As Boolean

    ' indicate the best found next density so far
    Public BestSoFar As Double
    Public BestSoFarID As Integer
    Public BestSoFarTotalFlux As Double

    Public LastErr As Double
    Public MaxAllowedNotBetterIteNum As Integer
    Public NotBetterIteNum As Integer
    Public OptimizationIsRunning As Boolean
    Public DensityMapGenerated As Boolean
    Public TotalFlux As Double

    ''' <summary>
    ''' A Windows Forms timer raises its Tick event on the thread running the UI message loop, so
    ''' work it drives runs between the forms' own event handling rather than alongside it.
    ''' </summary>
    Public ProcessTimer As System.Windows.Forms.Timer
    Public LoadedLogFileFolder As String

#Region "Global UI Related"
    ''' <summary>
    ''' A Color field holds Color.Empty until it is assigned.
    ''' </summary>
    Public MDIClientBC As Color
    Public MDIFormIndex As Integer
    Public FluxUnit As String
#End Region
#End Region
End Module
