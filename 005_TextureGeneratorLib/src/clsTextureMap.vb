' Holds a set of density maps and, at the same index, the dot patterns generated from them, and
' turns that set into dithered, smoothed, drawn or file-based textures. Maps are added, replaced
' or soft-deleted by name or index, and each change regenerates the matching clsDotPattern, whose
' progress events are forwarded through PostMessage. Dither and Smooth then move or regenerate
' dots cell by cell, reading the densities of each cell and its neighbours from the map at the
' same index. Export writes the dots of every live pattern to a tab-separated text file, Import
' reads such a file back into a single map, and the drawing functions render one pattern to a
' bitmap.
Imports System
Imports System.IO
Imports System.Math
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Runtime.Serialization.Formatters.Binary


<Serializable()> _
Partial Public Class clsTextureMap
    ''' <summary>
    ''' Reports progress to callers. msg names the job, type is "progress" or "progress-done", and
    ''' value1 and value2 are the current and total steps (or a percentage out of 100 during
    ''' import). It is marked NonSerialized so that Clone's serialization does not carry subscribers
    ''' into the copy.
    ''' </summary>
    <NonSerialized()> Public Event PostMessage(ByVal msg As String, ByVal type As String, ByVal value1 As Integer, ByVal value2 As Integer)

    ''' <summary>
    ''' ByDistance makes DitherSingleCell return at once, so no dot is moved. ByDensity shifts each
    ''' dot within a range derived from the cell's density. Random scatters the dots anywhere in
    ''' their cell.
    ''' </summary>
    Public Enum DitherTypes As Integer
        ByDistance = 0
        ByDensity = 1
        Random = 2
    End Enum

    ''' <summary>
    ''' Smooth maps these values to algorithms. Grid maps accept all five values, Hexagon maps
    ''' accept only the first three, and maps with any other distribution type are left unchanged.
    ''' </summary>
    Public Enum SmoothTypes As Integer
        CH_FixDensity = 0
        CH_DynamicDensity = 1
        SolnoRa = 2
        CentralExpansion = 3
        AdvancedCentralExpansion = 4
    End Enum

    ''' <summary>
    ''' Parallel to mPatterns: index i of both arrays is one entry, the ID used throughout. Every
    ''' method that grows or resets one array does the same to the other. Slots are soft-deleted
    ''' through the Deleted flag rather than removed, so IDs stay stable.
    ''' </summary>
    Private mDensityMaps() As clsDensityMap
    Private mPatterns() As clsDotPattern
    ''' <summary>
    ''' Defaults to ByDistance, under which Dither leaves dots unchanged until another mode is
    ''' chosen.
    ''' </summary>
    Private mDitherFlag As DitherTypes = DitherTypes.ByDistance

    ' Dither makes a new one before use; Mono's Random is not serializable, so Clone skips it.
    <NonSerialized()> Private rg As Random
    ''' <summary>
    ''' Passed to the GeneratePatternByDensity overload that takes it. The secondary-variable and
    ''' random-dot paths do not use it.
    ''' </summary>
    Private mMultiThreadEnabled As Boolean = False

    Public Property MultiThreadEnabled() As Boolean
        Get
            Return mMultiThreadEnabled
        End Get
        Set(ByVal value As Boolean)
            mMultiThreadEnabled = value
        End Set
    End Property
    ''' <summary>
    ''' Read by DitherSingleCell for each cell, so a change takes effect at the next Dither call.
    ''' </summary>
    Public Property DitherMode() As DitherTypes
        Get
            Return mDitherFlag
        End Get
        Set(ByVal value As DitherTypes)
            mDitherFlag = value
        End Set
    End Property


    ''' <summary>
    ''' Starts with one slot already flagged Deleted, so neither array is empty and the first
    ''' AddDensityMap reuses slot 0 instead of growing the arrays. The pattern's progress event is
    ''' wired here because each new clsDotPattern needs its own handler.
    ''' </summary>
    Public Sub New()
        ReDim mDensityMaps(0)
        mDensityMaps(0) = New clsDensityMap
        mDensityMaps(0).Deleted = True

        ReDim mPatterns(0)
        mPatterns(0) = New clsDotPattern
        AddHandler mPatterns(0).PatternProgressUpdate, AddressOf RaisePatternUpdateEvent
        mPatterns(0).Deleted = True

    End Sub
    ''' <summary>
    ''' Forwards a pattern's step count as "progress". When the last step is reached it also sends
    ''' "progress-done", so listeners get both messages for the final step.
    ''' </summary>
    Private Sub RaisePatternUpdateEvent(ByVal CurrentStep As Integer, ByVal TotalStep As Integer)
        RaiseEvent PostMessage("Pattern generating", "progress", CurrentStep, TotalStep)
        If CurrentStep = TotalStep Then
            RaiseEvent PostMessage("Pattern generating", "progress-done", CurrentStep, TotalStep)
        End If
    End Sub
    ''' <summary>
    ''' Deep-copies the object graph by serializing it to a memory stream and reading it back. The
    ''' stream is rewound to position 0 first because Deserialize reads from the current position.
    ''' </summary>
    Public Function Clone() As clsTextureMap

        Dim binaryFormatter As New BinaryFormatter
        Dim memStream As New MemoryStream()
        binaryFormatter.Serialize(memStream, Me)
        memStream.Position = 0
        ' Event handlers are not serialized, so the copy's patterns are tied to the copy here.
        Dim copy As clsTextureMap = CType(binaryFormatter.Deserialize(memStream), clsTextureMap)
        For Each p As clsDotPattern In copy.mPatterns
            AddHandler p.PatternProgressUpdate, AddressOf copy.RaisePatternUpdateEvent
        Next
        Return copy

    End Function
#Region "Add/Remove Density Maps"
    ''' <summary>
    ''' Resets to the same single deleted slot as the constructor. All earlier maps, patterns and
    ''' their IDs are dropped from this object.
    ''' </summary>
    Public Sub RemoveAllDensityMap()
        ReDim mDensityMaps(0)
        mDensityMaps(0) = New clsDensityMap
        mDensityMaps(0).Deleted = True

        ReDim mPatterns(0)
        mPatterns(0) = New clsDotPattern
        AddHandler mPatterns(0).PatternProgressUpdate, AddressOf RaisePatternUpdateEvent
        mPatterns(0).Deleted = True
    End Sub
    ''' <summary>
    ''' A slot whose map has the same name is reused even if it was removed, since FindMapIDbyName
    ''' ignores the Deleted flag. Otherwise the first deleted slot, or a new one, is taken. The
    ''' passed map is stored as it is, then renamed and marked live. With CreateDotPattern False,
    ''' the pattern in that slot keeps its earlier dots and only its name is updated.
    ''' </summary>
    Public Sub AddDensityMap(ByVal name As String, ByVal NewDensityMap As clsDensityMap, Optional ByVal CreateDotPattern As Boolean = True, Optional ByVal DotSorting As Boolean = False, Optional ByVal GroupingR As Double = 1.0)
        Dim ID As Integer = FindMapIDbyName(name)
        If ID < 0 Then
            ID = GetAvaliableID()
        End If
        mDensityMaps(ID) = NewDensityMap
        mDensityMaps(ID).Name = name
        mDensityMaps(ID).Deleted = False
        If CreateDotPattern Then mPatterns(ID).GeneratePatternByDensity(mDensityMaps(ID), mMultiThreadEnabled, DotSorting, GroupingR)
        mPatterns(ID).Name = name
    End Sub
    ''' <summary>
    ''' Chooses the slot the same way as the overload above, but always regenerates the pattern. It
    ''' does so through the GeneratePatternByDensity overload that takes the secondary variable type
    ''' and its high and low values, instead of the threading, sorting and grouping options.
    ''' </summary>
    Public Sub AddDensityMap(ByVal name As String, ByVal NewDensityMap As clsDensityMap, ByVal SecondaryVariableType As Integer, ByVal SVHiValue As Double, ByVal SVLoValue As Double)
        Dim ID As Integer = FindMapIDbyName(name)
        If ID < 0 Then
            ID = GetAvaliableID()
        End If
        mDensityMaps(ID) = NewDensityMap
        mDensityMaps(ID).Name = name
        mDensityMaps(ID).Deleted = False
        mPatterns(ID).GeneratePatternByDensity(mDensityMaps(ID), SecondaryVariableType, SVHiValue, SVLoValue)
        mPatterns(ID).Name = name
    End Sub
    ''' <summary>
    ''' Replaces the map at a known index and keeps the name that slot already had, so the name
    ''' carried by NewDensityMap is overwritten. A negative ID is ignored. A deleted slot is brought
    ''' back into use by setting Deleted to False.
    ''' </summary>
    Public Sub AddDensityMap(ByVal DenMapID As Integer, ByVal NewDensityMap As clsDensityMap, Optional ByVal CreateDotPattern As Boolean = True, Optional ByVal DotSorting As Boolean = False, Optional ByVal GroupingR As Double = 1.0)
        If DenMapID < 0 Then Exit Sub
        Dim nm As String = mDensityMaps(DenMapID).Name
        mDensityMaps(DenMapID) = NewDensityMap
        mDensityMaps(DenMapID).Name = nm
        mDensityMaps(DenMapID).Deleted = False
        If CreateDotPattern Then mPatterns(DenMapID).GeneratePatternByDensity(mDensityMaps(DenMapID), mMultiThreadEnabled, DotSorting, GroupingR)
        mPatterns(DenMapID).Name = nm
    End Sub
    ''' <summary>
    ''' Index-based form of the secondary-variable overload. It keeps the slot's old name, marks the
    ''' slot live and always regenerates its pattern.
    ''' </summary>
    Public Sub AddDensityMap(ByVal DenMapID As Integer, ByVal NewDensityMap As clsDensityMap, ByVal SecondaryVariableType As Integer, ByVal SVHiValue As Double, ByVal SVLoValue As Double)
        If DenMapID < 0 Then Exit Sub
        Dim nm As String = mDensityMaps(DenMapID).Name
        mDensityMaps(DenMapID) = NewDensityMap
        mDensityMaps(DenMapID).Name = nm
        mDensityMaps(DenMapID).Deleted = False
        mPatterns(DenMapID).GeneratePatternByDensity(mDensityMaps(DenMapID), SecondaryVariableType, SVHiValue, SVLoValue)
        mPatterns(DenMapID).Name = nm
    End Sub
    ''' <summary>
    ''' Chooses a slot like AddDensityMap, but fills the pattern with random dots drawn from the
    ''' density map instead of a regular layout.
    ''' </summary>
    Public Sub AddRandomDot(ByVal name As String, ByVal NewDensityMap As clsDensityMap, Optional ByVal DotSorting As Boolean = False, Optional ByVal GroupingR As Double = 1.0)
        Dim ID As Integer = FindMapIDbyName(name)
        If ID < 0 Then
            ID = GetAvaliableID()
        End If
        mDensityMaps(ID) = NewDensityMap
        mDensityMaps(ID).Name = name
        mDensityMaps(ID).Deleted = False
        mPatterns(ID).GenerateRandomDotsByDensity(mDensityMaps(ID), DotSorting, GroupingR)
        mPatterns(ID).Name = name
    End Sub
    ''' <summary>
    ''' Regenerates the random dots in one cell at the given density without writing that density
    ''' into the map, so the map and the cell's dots can differ afterwards. An unknown name does
    ''' nothing. This call takes the rectangle as X, Y, width, height, whereas
    ''' GenerateSingleCellPattern takes width, height, X, Y.
    ''' </summary>
    Public Sub RenewRandomDotInSingleCell(ByVal name As String, ByVal XID As Integer, ByVal YID As Integer, ByVal Denvalue As Double, Optional ByVal DotSorting As Boolean = False, Optional ByVal GroupingR As Double = 1.0)
        Dim ID As Integer = FindMapIDbyName(name)
        If ID < 0 Then Exit Sub
        Dim Scell As RectangleF = mDensityMaps(ID).GetCellRectangle(XID, YID)
        Dim w As Double = Scell.Width
        Dim h As Double = Scell.Height
        Dim cx As Double = Scell.X
        Dim cy As Double = Scell.Y
        mPatterns(ID).GenerateRandomDotsByDensity(XID, YID, Denvalue, cx, cy, w, h, mDensityMaps(ID).ShapeInfo, DotSorting, GroupingR)
    End Sub
#End Region
#Region "Modify Maps and Patterns"
    ''' <summary>
    ''' Regenerates every live pattern from its map with sorting off and a grouping radius of 1.0.
    ''' Options given earlier to AddDensityMap are therefore not kept.
    ''' </summary>
    Public Sub RefreshPatterns()
        For i As Integer = 0 To UBound(mDensityMaps)
            If Not mDensityMaps(i).Deleted Then mPatterns(i).GeneratePatternByDensity(mDensityMaps(i), mMultiThreadEnabled, False, 1.0)
        Next
    End Sub
    ''' <summary>
    ''' Stores the given map itself, so the slot takes that map's own Name and Deleted values. It
    ''' then regenerates the whole pattern with sorting off and a grouping radius of 1.0.
    ''' </summary>
    Public Sub ModifyDensityMap(ByVal PatternID As Integer, ByVal NewDensityMap As clsDensityMap)
        mDensityMaps(PatternID) = NewDensityMap
        mPatterns(PatternID).GeneratePatternByDensity(mDensityMaps(PatternID), mMultiThreadEnabled, False, 1.0)
    End Sub
    ''' <summary>
    ''' Name-based form of the overload above. The slot is found by the old name before the new map,
    ''' with its own name, replaces it.
    ''' </summary>
    Public Sub ModifyDensityMap(ByVal name As String, ByVal NewDensityMap As clsDensityMap)
        Dim ID As Integer = FindMapIDbyName(name)
        mDensityMaps(ID) = NewDensityMap
        mPatterns(ID).GeneratePatternByDensity(mDensityMaps(ID), mMultiThreadEnabled, False, 1.0)
    End Sub
    ''' <summary>
    ''' Writes the new density into one cell of the map and rebuilds only that cell's dots, using
    ''' the map's distribution type and shape. Neighbouring cells keep their dots.
    ''' </summary>
    Public Sub ModifyDensityMap(ByVal name As String, ByVal XID As Integer, ByVal YID As Integer, ByVal NewDensity As Double)
        Dim ID As Integer = FindMapIDbyName(name)
        mDensityMaps(ID).SetSingleDensity(XID, YID, NewDensity)

        Dim Scell As RectangleF = mDensityMaps(ID).GetCellRectangle(XID, YID)
        Dim w As Double = Scell.Width
        Dim h As Double = Scell.Height
        Dim cx As Double = Scell.X
        Dim cy As Double = Scell.Y
        mPatterns(ID).GenerateSingleCellPattern(XID, YID, NewDensity, w, h, cx, cy, mDensityMaps(ID).DistributionType, mDensityMaps(ID).ShapeInfo)
    End Sub
    ''' <summary>
    ''' Rebuilds one cell's dots for a chosen density and leaves the stored density unchanged,
    ''' unlike the single-cell ModifyDensityMap.
    ''' </summary>
    Public Sub GenerateSingleCellPatternbySpecifiedDensityValue(ByVal PatternID As Integer, ByVal XID As Integer, ByVal YID As Integer, ByVal DensityValue As Double)
        Dim Scell As RectangleF = mDensityMaps(PatternID).GetCellRectangle(XID, YID)
        Dim w As Double = Scell.Width
        Dim h As Double = Scell.Height
        Dim cx As Double = Scell.X
        Dim cy As Double = Scell.Y
        mPatterns(PatternID).GenerateSingleCellPattern(XID, YID, DensityValue, w, h, cx, cy, mDensityMaps(PatternID).DistributionType, mDensityMaps(PatternID).ShapeInfo)
    End Sub
    ''' <summary>
    ''' Same as the overload above, with the index found by name.
    ''' </summary>
    Public Sub GenerateSingleCellPatternbySpecifiedDensityValue(ByVal name As String, ByVal XID As Integer, ByVal YID As Integer, ByVal DensityValue As Double)
        Dim PatternID As Integer = FindMapIDbyName(name)
        Dim Scell As RectangleF = mDensityMaps(PatternID).GetCellRectangle(XID, YID)
        Dim w As Double = Scell.Width
        Dim h As Double = Scell.Height
        Dim cx As Double = Scell.X
        Dim cy As Double = Scell.Y
        mPatterns(PatternID).GenerateSingleCellPattern(XID, YID, DensityValue, w, h, cx, cy, mDensityMaps(PatternID).DistributionType, mDensityMaps(PatternID).ShapeInfo)
    End Sub
#End Region
#Region "Density Map access Functions"
    ''' <summary>
    ''' Looks up the index and defers to the index overload. An unknown name gives -1, which that
    ''' overload's range check ignores.
    ''' </summary>
    Public Sub RemoveDensityMap(ByVal name As String)
        Dim ID As Integer = FindMapIDbyName(name)
        RemoveDensityMap(ID)
    End Sub
    Public Sub RemoveDensityMap(ByVal ID As Integer)
        ' Soft delete: the slot, its name and its dots stay in place. GetDensityMap and GetPattern
        ' by name still return them, and a later AddDensityMap with that name, or a later search
        ' for a free slot, reuses the slot.
        If ID >= 0 And ID <= UBound(mDensityMaps) Then
            mDensityMaps(ID).Deleted = True
            mPatterns(ID).Deleted = True
        End If
    End Sub
    ''' <summary>
    ''' An unknown name returns a fresh map that is not stored here, so changes made to it have no
    ''' effect on this texture.
    ''' </summary>
    Public Function GetDensityMap(ByVal name As String) As clsDensityMap
        Dim ID As Integer = FindMapIDbyName(name)
        If ID <> -1 Then
            Return mDensityMaps(ID)
        Else
            Return New clsDensityMap
        End If
    End Function
    Public Function GetDensityMap(ByVal ID As Integer) As clsDensityMap
        If ID >= 0 And ID <= UBound(mDensityMaps) Then
            Return mDensityMaps(ID)
        Else : Return New clsDensityMap
        End If
    End Function
    ''' <summary>
    ''' As with GetDensityMap, an unknown name gives a new pattern that is not stored here.
    ''' </summary>
    Public Function GetPattern(ByVal name As String) As clsDotPattern
        Dim ID As Integer = FindMapIDbyName(name)
        If ID <> -1 Then
            Return mPatterns(ID)
        Else
            Return New clsDotPattern
        End If
    End Function
    Public Function GetPattern(ByVal ID As Integer) As clsDotPattern
        ' The range is checked against mDensityMaps, which works because both arrays have the same
        ' bounds.
        If ID >= 0 And ID <= UBound(mDensityMaps) Then
            Return mPatterns(ID)
        Else : Return New clsDotPattern
        End If
    End Function
    ''' <summary>
    ''' Returns the first deleted slot. If there is none, the For loop leaves i one past the last
    ''' index, so ReDim Preserve grows both arrays by one. For example, with indexes 0 to 2 all
    ''' live, i ends at 3 and both arrays grow to four elements. The new map is not marked Deleted
    ''' here; callers set its flag and name.
    ''' </summary>
    Private Function GetAvaliableID() As Integer
        Dim i As Integer
        For i = 0 To UBound(mDensityMaps)
            If mDensityMaps(i).Deleted Then
                Return i
            End If
        Next
        ReDim Preserve mDensityMaps(i)
        mDensityMaps(i) = New clsDensityMap
        ReDim Preserve mPatterns(i)
        mPatterns(i) = New clsDotPattern
        AddHandler mPatterns(i).PatternProgressUpdate, AddressOf RaisePatternUpdateEvent
        Return i
    End Function
    ''' <summary>
    ''' Linear search on Name alone. Deleted slots match too, and if two slots share a name, the
    ''' first match wins.
    ''' </summary>
    Private Function FindMapIDbyName(ByVal nm As String) As Integer
        For i As Integer = 0 To UBound(mDensityMaps)
            If mDensityMaps(i).Name = nm Then
                Return i
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Collects the names of live maps in slot order, growing the array by one element per match.
    ''' When no map is live, the result still has one element, left as Nothing, rather than being
    ''' empty.
    ''' </summary>
    Public Function GetDensityMapNames() As String()
        Dim Names(0) As String
        Dim total As Integer = 0
        For i As Integer = 0 To UBound(mDensityMaps)
            If mDensityMaps(i).Deleted = False Then
                ReDim Preserve Names(total)
                Names(total) = mDensityMaps(i).Name
                total = total + 1
            End If
        Next
        Return Names
    End Function
#End Region
#Region "Texture Map Import/Export Functions"
    ''' <summary>
    ''' Writes a text header, then one line for each sphere or thin-cone dot of every live pattern,
    ''' cell by cell. The "Texture Features" line marks where ImportSollaTorTextureFile starts
    ''' reading dot rows. The file is written as ASCII and overwritten, since append is False.
    ''' </summary>
    Public Sub ExportSollaTorTextureFile(ByVal FileName As String)
        Dim app As New WindowsFormsApplicationBase 'use for Doevents
        Dim wr As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(FileName, False, System.Text.Encoding.ASCII)
        wr.WriteLine("RepTile Texture File")
        wr.WriteLine("Filename: " & FileName)
        wr.WriteLine("Date: " & DateTime.Today.ToString)
        wr.WriteLine("Version: 1.0")
        wr.WriteLine("Texture Type: 3")
        wr.WriteLine("")
        wr.WriteLine("Texture Features")


        Dim sh As New clsDotMap
        Dim d As New clsDot
        ' All cells of live patterns are counted first, so each progress message can report a
        ' fixed total.
        Dim TotalCellNumber As Integer = 0
        For i As Integer = 0 To UBound(mPatterns)
            If mDensityMaps(i).Deleted Then Continue For
            ' Uses (DimX + 1) * (DimY + 1) because DimX and DimY are upper indexes, as the loops
            ' below run from 0 To DimX.
            TotalCellNumber = TotalCellNumber + (mPatterns(i).DimX + 1) * (mPatterns(i).DimY + 1)
        Next
        Dim CurrentCellCounter As Integer = 0
        For MapID As Integer = 0 To UBound(mPatterns)
            If Not mDensityMaps(MapID).Deleted Then

                For XCellID As Integer = 0 To mPatterns(MapID).DimX
                    For YCellID As Integer = 0 To mPatterns(MapID).DimY
                        ' Lets the UI process pending messages while this runs on its thread.
                        app.DoEvents()
                        sh = mPatterns(MapID).GetDotMap(XCellID, YCellID)
                        sh.MoveReaderFlagtoFirst()
                        ' The loop bound is the total itself, so GetNextDot is asked one more time
                        ' than there are dots. The Nothing check below skips any call that returns
                        ' no dot.
                        For i As Integer = 0 To sh.GetTotalDotNum()
                            d = sh.GetNextDot
                            If Not d Is Nothing Then

                                Dim type As Integer
                                ' Only spheres and thin cones have a type code in the file, 3 and
                                ' 2. Other dots are left out, as a blank line would end the import.
                                Select Case d.ShapeInfo.ShapeType
                                    Case clsShapeInfo.ShapeTypes.Sphere
                                        type = 3
                                    Case clsShapeInfo.ShapeTypes.ThinCone
                                        type = 2
                                    Case Else
                                        type = -1
                                End Select

                                Dim strTrace As String = ""
                                Select Case type
                                    Case 3
                                        ' A sphere row holds type, bump sign, X, Y, radius and
                                        ' height, separated by tabs. Numbers are formatted by VB's
                                        ' string conversion with the current culture, and the
                                        ' import converts them back the same way.
                                        strTrace = CType(type, String) & vbTab & CType(d.ShapeInfo.BumpSign, String) & vbTab & CType(d.X, String) & vbTab & CType(d.Y, String) & vbTab & CType(d.Radius, String) & vbTab & CType(d.Height, String)
                                    Case 2
                                        ' A thin-cone row has nine columns: type, sign, X, Y, a
                                        ' fixed angle of 0.0001, the radius, then three fixed
                                        ' values. Only the sign, position and radius come from the
                                        ' dot.
                                        Dim AngleinDegree As Double = 0.0001
                                        strTrace = CType(type, String) & vbTab & CType(d.ShapeInfo.BumpSign, String) & vbTab & CType(d.X, String) & vbTab & CType(d.Y, String) & vbTab & CType(AngleinDegree, String) & vbTab & CType(d.Radius, String) & vbTab & "0.01" & vbTab & CType(AngleinDegree * 0.01, String) & vbTab & "89.9"

                                End Select

                                If strTrace <> "" Then wr.WriteLine(strTrace)

                            End If
                        Next
                        CurrentCellCounter = CurrentCellCounter + 1
                        RaiseEvent PostMessage("Saving Texture file", "progress", CurrentCellCounter, TotalCellNumber)
                    Next
                Next
            End If
        Next
        ' Closing flushes the writer before "progress-done" is sent.
        wr.Close()
        RaiseEvent PostMessage("Saving Texture file", "progress-done", CurrentCellCounter, TotalCellNumber)
    End Sub

    ''' <summary>
    ''' Replaces all maps and patterns with a single live slot 0, sized by the caller's map size,
    ''' origin and cell widths and heights. It then reads dot rows into that slot's cells and
    ''' derives each cell's density from the dots the cell received. If the first line does not
    ''' start with "RepTile Texture File" (in any case), the file is closed and nothing changes.
    ''' </summary>
    Public Sub ImportSollaTorTextureFile(ByVal fName As String, ByVal MapSizeX As Double, ByVal MapSizeY As Double, ByVal CellWidth() As Double, ByVal CellHeight() As Double, ByVal OriginX As Double, ByVal OriginY As Double)
        Dim app As New WindowsFormsApplicationBase 'use for Doevents
        Dim rd As StreamReader = My.Computer.FileSystem.OpenTextFileReader(fName)
        Dim s As String = rd.ReadLine
        ' LCase and Mid make the check case-insensitive and ignore anything after the first 20
        ' characters.
        If LCase(Mid(s, 1, 20)) <> "reptile texture file" Then
            rd.Close()
            Exit Sub
        End If


        ' From here the earlier maps are gone, even if no dot row follows.
        ReDim mDensityMaps(0)
        mDensityMaps(0) = New clsDensityMap()
        mDensityMaps(0).Deleted = False

        ReDim mPatterns(0)
        mPatterns(0) = New clsDotPattern()
        AddHandler mPatterns(0).PatternProgressUpdate, AddressOf RaisePatternUpdateEvent
        mPatterns(0).Deleted = False

        mDensityMaps(0).MapHeight = MapSizeY
        mDensityMaps(0).MapWidth = MapSizeX

        mDensityMaps(0).OriginX = OriginX
        mDensityMaps(0).OriginY = OriginY

        mDensityMaps(0).CellWidth = CellWidth
        mDensityMaps(0).CellHeight = CellHeight

        ' Both arrays are indexed by the column in CellWidth and the row in CellHeight, matching
        ' the cell grid.
        Dim DenMap(UBound(CellWidth), UBound(CellHeight)) As Double
        Dim sum(UBound(CellWidth), UBound(CellHeight)) As Double

        Dim TraceTrexStarted As Boolean = False
        Dim d As New clsDot
        Dim ary() As String
        ' The file length and a running count of characters read give the percentage used in
        ' progress messages.
        Dim TotalFileSize As Long = My.Computer.FileSystem.GetFileInfo(fName).Length
        Dim CurrentPosition As Long = 0
        RaiseEvent PostMessage("Loading Texture file", "progress", 0, 100)
        Do While Not rd.EndOfStream
            app.DoEvents()
            s = rd.ReadLine
            ' Adds two for the line break, assuming CR LF, so the progress percentage is an
            ' estimate.
            CurrentPosition = CurrentPosition + s.Length + 2
            If Not TraceTrexStarted Then
                ' Header lines before the "Texture Features" marker are skipped.
                If LCase(Mid(s, 1, 16)) = "texture features" Then
                    TraceTrexStarted = True
                End If
            Else
                If s = "" Then Exit Do
                ary = Split(s, vbTab)
                ' Sphere rows take radius and height from the fifth and sixth columns. Thin-cone
                ' rows set both radius and height from the sixth column, which holds the radius
                ' written by the export.
                Select Case CInt(ary(0))
                    Case 3
                        d.ShapeInfo.ShapeType = clsShapeInfo.ShapeTypes.Sphere
                        d.ShapeInfo.BumpSign = CType(ary(1), clsShapeInfo.BumpSigns)
                        d.X = ary(2)
                        d.Y = ary(3)
                        d.ShapeInfo.Radius = ary(4)
                        d.ShapeInfo.Height = ary(5)
                    Case 2
                        d.ShapeInfo.ShapeType = clsShapeInfo.ShapeTypes.ThinCone
                        d.ShapeInfo.BumpSign = CType(ary(1), clsShapeInfo.BumpSigns)
                        d.X = ary(2)
                        d.Y = ary(3)
                        d.ShapeInfo.Radius = ary(5)
                        d.ShapeInfo.Height = ary(5)
                End Select

                'Put the dot to the right position in mPatterns
                Dim CellIDx As Integer
                Dim CellIDy As Integer
                ' Finds the cell that contains the dot. Dots outside the grid are dropped and add
                ' nothing to any cell's density. Progress is posted only for dots that are kept.
                mDensityMaps(0).GetCellIDbyPosition(d.X, d.Y, CellIDx, CellIDy)
                If CellIDx >= 0 AndAlso CellIDx <= UBound(sum, 1) AndAlso CellIDy >= 0 AndAlso CellIDy <= UBound(sum, 2) Then
                    ' Accumulates covered area per cell; the loop after reading turns it into a
                    ' density.
                    sum(CellIDx, CellIDy) += d.ShapeInfo.Area
                    mPatterns(0).AddDotinCell(CellIDx, CellIDy, d)
                    RaiseEvent PostMessage("Loading Texture file", "progress", CInt(CurrentPosition / TotalFileSize * 100), 100)
                End If
            End If
        Loop

        ' Density is the summed dot area divided by the cell's absolute area. For example, a 2 by
        ' 3 cell holding two dots of area 1.5 each gets 3 / 6 = 0.5. Abs keeps the area positive
        ' when a width or height is negative.
        For i As Integer = 0 To UBound(CellWidth)
            For j As Integer = 0 To UBound(CellHeight)
                Dim SingleCellArea As Double = Abs(CellWidth(i) * CellHeight(j))
                DenMap(i, j) = sum(i, j) / SingleCellArea
            Next
        Next

        ' The map's densities are set from the dots, so the imported dots and the map agree
        ' without regenerating the pattern.
        mDensityMaps(0).SetDensityMap(DenMap)
        mDensityMaps(0).CellWidth = CellWidth
        mDensityMaps(0).CellHeight = CellHeight

        rd.Close()
        RaiseEvent PostMessage("Loading Texture file", "progress-done", 100, 100)
    End Sub
#End Region


    ''' <summary>
    ''' A new Random is created on each call, which also covers copies made by Clone, where rg is
    ''' not serialized. Every cell of every live pattern is then dithered by DitherSingleCell under
    ''' the current DitherMode.
    ''' </summary>
    Public Sub Dither(Optional ByVal DitherRangeX As Double = 0, Optional ByVal DitherRangeY As Double = 0)
        rg = New Random
        For MapID As Integer = 0 To UBound(mPatterns)
            If mDensityMaps(MapID).Deleted Then Continue For
            For XCellID As Integer = 0 To mPatterns(MapID).DimX
                For YCellID As Integer = 0 To mPatterns(MapID).DimY
                    DitherSingleCell(MapID, XCellID, YCellID, DitherRangeX, DitherRangeY)
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Dithers one cell of the pattern at index 0 only, whatever other maps exist.
    ''' </summary>
    Public Sub Dither(ByVal XID As Integer, ByVal YID As Integer, Optional ByVal DitherRangeX As Double = 0, Optional ByVal DitherRangeY As Double = 0)
        rg = New Random
        DitherSingleCell(0, XID, YID, DitherRangeX, DitherRangeY)
    End Sub

    ''' <summary>
    ''' Moves the dots of one cell in place according to mDitherFlag. ByDistance returns without
    ''' change. Random places each dot uniformly in the cell and returns. ByDensity may replace the
    ''' given ranges, then continues to the shared jitter loop at the end. rg must already be set,
    ''' which both Dither overloads do.
    ''' </summary>
    Private Sub DitherSingleCell(ByVal PatternID As Integer, ByVal XID As Integer, ByVal YID As Integer, Optional ByVal DitherRangeX As Double = 0, Optional ByVal DitherRangeY As Double = 0)
        Dim Sh As New clsDotMap
        Dim d As New clsDot
        Sh = mPatterns(PatternID).GetDotMap(XID, YID)

        Select Case mDitherFlag
            Case DitherTypes.ByDistance
                Exit Sub
            Case DitherTypes.ByDensity
                Dim size As Double = 0
                Dim sizeY As Double = 0
                Dim den As Double = 0
                Dim sb As Double = 0
                den = mDensityMaps(PatternID).GetSingleDensity(XID, YID)
                sb = clsShapeInfo.Area(mDensityMaps(PatternID).ShapeInfo)

                ' The spacing between dots is derived from dot area sb and density den, since
                ' density is dot area per unit area. For a grid, sb = 0.5 and den = 0.125 give
                ' size = 2. For a hexagon, the extra 4/3 factor turns sb = 3 and den = 1 into size
                ' = Sqrt(4) = 2. Other distribution types leave size at 0.
                Select Case mDensityMaps(PatternID).DistributionType
                    Case clsDensityMap.DistributionTypes.Grid
                        size = Sqrt(sb / den)
                        sizeY = size
                    Case clsDensityMap.DistributionTypes.Hexagon
                        size = Sqrt(sb * 4.0 / (den * 3.0))
                        sizeY = size
                    Case clsDensityMap.DistributionTypes.StaggerGrid
                        size = Sqrt(sb / den)
                        sizeY = size
                End Select

                ' For spheres and thin cones, the range is half the spacing minus the shape
                ' radius, so a dot moved by the full range still ends within half a spacing of its
                ' start. Size 2 and radius 0.4 give a range of 0.6. Other shapes keep the ranges
                ' passed in.
                If mDensityMaps(PatternID).ShapeInfo.ShapeType = clsShapeInfo.ShapeTypes.Sphere Or mDensityMaps(PatternID).ShapeInfo.ShapeType = clsShapeInfo.ShapeTypes.ThinCone Then
                    DitherRangeX = size / 2.0 - mDensityMaps(PatternID).ShapeRadius
                    DitherRangeY = sizeY / 2.0 - mDensityMaps(PatternID).ShapeRadius
                End If
            Case DitherTypes.Random
                Dim rec As RectangleF = mDensityMaps(PatternID).GetCellRectangle(XID, YID)
                Dim w As Double = rec.Width
                Dim h As Double = rec.Height
                Dim x As Double = rec.X
                Dim y As Double = rec.Y

                Sh.MoveReaderFlagtoFirst()
                d = Sh.GetNextDot()
                While d IsNot Nothing
                    Dim i As Integer
                    i = Sh.CurrentDotID
                    ' NextDouble lies in [0, 1), so each new coordinate runs from the cell's X and
                    ' Y up to, but not including, X + width and Y + height. Old positions are
                    ' discarded.
                    Dim nx As Double = w * rg.NextDouble + x
                    Dim ny As Double = h * rg.NextDouble + y
                    d.X = nx
                    d.Y = ny
                    d = Sh.GetNextDot()
                End While
                Exit Sub
            Case Else
                Exit Sub
        End Select

        ' A negative range, which arises when the spacing is smaller than the shape's diameter, is
        ' clamped to 0, so those dots stay where they are.
        If DitherRangeX < 0 Then DitherRangeX = 0
        If DitherRangeY < 0 Then DitherRangeY = 0

        Sh.MoveReaderFlagtoFirst()
        d = Sh.GetNextDot()
        While d IsNot Nothing
            Dim i As Integer
            Dim x As Double
            Dim y As Double
            i = Sh.CurrentDotID
            x = d.X
            y = d.Y
            ' rg.NextDouble * 2 - 1 lies in [-1, 1), so each coordinate moves by up to its range
            ' in either direction, independently in X and Y.
            Dim nx As Double = x + (rg.NextDouble * 2 - 1) * DitherRangeX
            Dim ny As Double = y + (rg.NextDouble * 2 - 1) * DitherRangeY
            d.X = nx
            d.Y = ny
            d = Sh.GetNextDot()
        End While
    End Sub
    ''' <summary>
    ''' Visits every cell of every live map and picks the algorithm from the map's distribution type
    ''' and SmoothType. On Hexagon maps, CentralExpansion and AdvancedCentralExpansion do nothing,
    ''' and all other distribution types are skipped.
    ''' </summary>
    Public Sub Smooth(Optional ByVal SmoothType As SmoothTypes = SmoothTypes.CH_FixDensity)
        For PatternID As Integer = 0 To UBound(mPatterns)
            If mDensityMaps(PatternID).Deleted Then Continue For
            For XCellID As Integer = 0 To mPatterns(PatternID).DimX
                For YCellID As Integer = 0 To mPatterns(PatternID).DimY

                    If mDensityMaps(PatternID).DistributionType = clsDensityMap.DistributionTypes.Grid Then
                        'Old algorithm for Grid pattern
                        Select Case SmoothType
                            Case clsTextureMap.SmoothTypes.CH_FixDensity
                                SmoothSingleCell(PatternID, XCellID, YCellID, False)
                            Case clsTextureMap.SmoothTypes.CH_DynamicDensity
                                SmoothSingleCell(PatternID, XCellID, YCellID, True)
                            Case clsTextureMap.SmoothTypes.SolnoRa
                                SmoothBySolnoRaAlgo(PatternID, XCellID, YCellID)
                            Case clsTextureMap.SmoothTypes.CentralExpansion
                                SmoothByCentralExpansionAlgo(PatternID, XCellID, YCellID)
                            Case clsTextureMap.SmoothTypes.AdvancedCentralExpansion
                                SmoothByAdvancedCentralExpansionAlgo(PatternID, XCellID, YCellID)
                        End Select

                    ElseIf mDensityMaps(PatternID).DistributionType = clsDensityMap.DistributionTypes.Hexagon Then
                        Select Case SmoothType
                            Case clsTextureMap.SmoothTypes.CH_FixDensity
                                SmoothSingleCell(PatternID, XCellID, YCellID, False)
                            Case clsTextureMap.SmoothTypes.CH_DynamicDensity
                                SmoothSingleCell(PatternID, XCellID, YCellID, True)
                            Case clsTextureMap.SmoothTypes.SolnoRa
                                SmoothBySolnoRaAlgoHex(PatternID, XCellID, YCellID)
                        End Select
                    End If
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds one grid cell as a bent pattern whose dot spacing changes linearly across the cell.
    ''' It averages the 3 by 3 neighbourhood into four quadrant densities, derives per-column and
    ''' per-row spacings from them, scales those to the cell size and passes them to
    ''' GenerateSingleCellPatternByBumpArray. A zero density leaves the cell untouched.
    ''' </summary>
    Private Sub SmoothBySolnoRaAlgo(ByVal PatternID As Integer, ByVal XID As Integer, ByVal YID As Integer)
        Dim ultDensity(3) As Double 'The density value of the ultimate desirable pattern
        Dim DenMap(2, 2) As Double 'Store the density value, and its surrounding values(9 values totally, but if at the edge or corner, using the dentity of the current DenMap cell. There is no repeat now, 7 values used at most)
        Dim Bump As Double
        'First check if the density value is zero. If so, return
        DenMap(1, 1) = mDensityMaps(PatternID).GetSingleDensity(XID, YID)
        If DenMap(1, 1) = 0 Then Exit Sub

        'Setting 4 cells each to be the average of surrounding values
        'First, Calculating all the density value DenMap(0,0)~Map(2,2)
        For i As Integer = -1 To 1
            For j As Integer = -1 To 1
                ' If only the row is off the map, the cell in the current row and the neighbour's
                ' column is used. If only the column is off, the cell in the current column and
                ' the neighbour's row is used. If both are off, the current cell is used, so the 3
                ' by 3 window is always full.
                If (XID + i < 0 Or XID + i > mDensityMaps(PatternID).DensityMapDimX) And (YID + j < 0 Or YID + j > mDensityMaps(PatternID).DensityMapDimY) Then 'both x and y are off the map 
                    DenMap(i + 1, j + 1) = DenMap(1, 1)
                ElseIf (XID + i >= 0 And XID + i <= mDensityMaps(PatternID).DensityMapDimX) And (YID + j < 0 Or YID + j > mDensityMaps(PatternID).DensityMapDimY) Then 'only y is off the map
                    DenMap(i + 1, j + 1) = mDensityMaps(PatternID).GetSingleDensity(XID + i, YID)
                ElseIf (XID + i < 0 Or XID + i > mDensityMaps(PatternID).DensityMapDimX) And (YID + j >= 0 And YID + j <= mDensityMaps(PatternID).DensityMapDimY) Then 'only x is off the map
                    DenMap(i + 1, j + 1) = mDensityMaps(PatternID).GetSingleDensity(XID, YID + j)
                Else
                    DenMap(i + 1, j + 1) = mDensityMaps(PatternID).GetSingleDensity(XID + i, YID + j)
                End If
            Next
        Next
        'Second, calculating the average value of the 4 bent surface.
        For i As Integer = 0 To 1
            For j As Integer = 0 To 1
                ' ultDensity(i * 2 + j) averages the 2 by 2 block that starts at DenMap(i, j).
                ' Indexes 0 and 3 are the blocks on one diagonal, and 1 and 2 are the blocks on
                ' the other.
                ultDensity(i * 2 + j) = (DenMap(i, j) + DenMap(i + 1, j) + DenMap(i, j + 1) + DenMap(i + 1, j + 1)) / 4.0
            Next j
        Next i

        'Using the determanat to calculate the bump
        Bump = (ultDensity(0) * ultDensity(3) - ultDensity(1) * ultDensity(2)) / (ultDensity(0) + ultDensity(1) + ultDensity(2) + ultDensity(3))
        If Double.IsInfinity(Bump) Or Double.IsNaN(Bump) Then Exit Sub
        Dim a11 As Double = ultDensity(0) - Bump
        Dim a12 As Double = ultDensity(2) + Bump
        Dim a21 As Double = ultDensity(1) + Bump
        Dim a22 As Double = ultDensity(3) - Bump
        If Abs(a11) < 0.001 Or Abs(a12) < 0.001 Or Abs(a21) < 0.001 Or Abs(a22) < 0.001 Then Exit Sub 'If the bump is extremely big or small, better don't change. We don't want to create dense dot region or sparse dot region.

        ' calculating the shape parameter X, Y, phi, area
        ' Here we use ultDensity to generate the bent pattern
        Dim sArea As Double = mDensityMaps(PatternID).ShapeInfo.Area() * mDensityMaps(PatternID).BumpAreaRatio  'Reduce a little in case the colume overlap with the cylinder such that dot shape is symetric. Otherwise, the Clip function will have a bug.
        Dim d01 As Double
        Dim d10 As Double
        ' dd is the spacing at the first column, and temp1 and temp2 are the spacings at the far
        ' column and far row. With uniform density 1 and sArea 1, Bump is 0, a11 to a22 are all 1,
        ' and dd, temp1 and temp2 all equal 1. The increments below are then 0 and the spacing
        ' stays even.
        Dim dd As Double = Sqrt(sArea / a11)
        Dim temp1 As Double = Sqrt(sArea * a11 / (a12 ^ 2))
        Dim temp2 As Double = Sqrt(sArea * (a12 ^ 2) / (a22 ^ 2) / a11)

        Dim r As RectangleF = mDensityMaps(PatternID).GetCellRectangle(XID, YID)
        Dim width As Double = r.Width
        Dim height As Double = r.Height

        ' The column count is the cell width over the mean of the first and last spacing. Width 10
        ' with dd = temp1 = 1 gives nx = CInt(20 / 2) = 10.
        Dim nx As Integer = CInt(2 * Abs(width) / (dd + temp1))   'nx is at least an odd number, always 1 smaller than devided first or last cell by 2 (now half cell change to full cell. adding back half cell at each side). => nx >= nomial nx
        Dim ny As Integer = CInt(2 * Abs(height) / (dd + temp2))
        d01 = (temp1 - dd) / (nx - 1)  'increment to dimenstion 1
        d10 = (temp2 - dd) / (ny - 1) 'increment to dimenstion 2
        Dim sh As clsDotMap = mPatterns(PatternID).GetDotMap(XID, YID)
        Dim cx As Double = r.X
        Dim cy As Double = r.Y
        Dim d1(nx - 1) As Double 'These two arrays contain the bump radius based on linear interpolation, this is the input of the Texture.BumpSing() function
        Dim d2(ny - 1) As Double
        Dim total As Double = 0
        ' Spacings grow linearly from dd by d01 per column and carry the sign of the axis
        ' orientation.
        For i As Integer = 1 To nx
            d1(i - 1) = mDensityMaps(PatternID).XAxisOrientation * (dd + (i - 1) * d01)
            total = total + d1(i - 1)
        Next
        ' Abs keeps the orientation sign in d1 while the magnitudes are rescaled to sum exactly to
        ' the cell width. In the example above, ten spacings of 1 over width 10 give scalar = 1.
        Dim scalar As Double = Abs(width / total)
        For i As Integer = 1 To nx
            d1(i - 1) = d1(i - 1) * scalar 'Rescaling the total to make it equal to the original mapsize
        Next

        total = 0
        For i As Integer = 1 To ny
            d2(i - 1) = mDensityMaps(PatternID).YAxisOrientation * (dd + (i - 1) * d10)
            total = total + d2(i - 1)
        Next
        scalar = Abs(height / total)
        For i As Integer = 1 To ny
            d2(i - 1) = d2(i - 1) * scalar
        Next
        ' The dots of this cell are replaced using the spacing arrays; neighbouring cells are not
        ' touched.
        mPatterns(PatternID).GenerateSingleCellPatternByBumpArray(XID, YID, d1, d2, width, height, cx, cy, mDensityMaps(PatternID).DistributionType, mDensityMaps(PatternID).ShapeInfo)

    End Sub
    ''' <summary>
    ''' Hexagon form of SmoothBySolnoRaAlgo. The neighbourhood, the quadrant averages and the row
    ''' spacings are built the same way. Columns, however, are laid out in groups of three, with two
    ''' spacing entries per group: one based on dd and one on dd / 2.
    ''' </summary>
    Private Sub SmoothBySolnoRaAlgoHex(ByVal PatternID As Integer, ByVal XID As Integer, ByVal YID As Integer)
        Dim ultDensity(3) As Double 'The density value of the ultimate desirable pattern
        Dim DenMap(2, 2) As Double 'Store the density value, and its surrounding values(9 values totally, but if at the edge or corner, using the dentity of the current DenMap cell. There is no repeat now, 7 values used at most)
        Dim Bump As Double
        'First check if the density value is zero. If so, return
        DenMap(1, 1) = mDensityMaps(PatternID).GetSingleDensity(XID, YID)
        If DenMap(1, 1) = 0 Then Exit Sub

        'Setting 4 cells each to be the average of surrounding values
        'First, Calculating all the density value DenMap(0,0)~Map(2,2)
        For i As Integer = -1 To 1
            For j As Integer = -1 To 1
                If (XID + i < 0 Or XID + i > mDensityMaps(PatternID).DensityMapDimX) And (YID + j < 0 Or YID + j > mDensityMaps(PatternID).DensityMapDimY) Then 'both x and y are off the map 
                    DenMap(i + 1, j + 1) = DenMap(1, 1)
                ElseIf (XID + i >= 0 And XID + i <= mDensityMaps(PatternID).DensityMapDimX) And (YID + j < 0 Or YID + j > mDensityMaps(PatternID).DensityMapDimY) Then 'only y is off the map
                    DenMap(i + 1, j + 1) = mDensityMaps(PatternID).GetSingleDensity(XID + i, YID)
                ElseIf (XID + i < 0 Or XID + i > mDensityMaps(PatternID).DensityMapDimX) And (YID + j >= 0 And YID + j <= mDensityMaps(PatternID).DensityMapDimY) Then 'only x is off the map
                    DenMap(i + 1, j + 1) = mDensityMaps(PatternID).GetSingleDensity(XID, YID + j)
                Else
                    DenMap(i + 1, j + 1) = mDensityMaps(PatternID).GetSingleDensity(XID + i, YID + j)
                End If
            Next
        Next
        'Second, calculating the average value of the 4 bent surface for hex
        For i As Integer = 0 To 1
            For j As Integer = 0 To 1
                ultDensity(i * 2 + j) = (DenMap(i, j) + DenMap(i + 1, j) + DenMap(i, j + 1) + DenMap(i + 1, j + 1)) / 4.0
            Next j
        Next i

        'Using the determanat to calculate the bump
        Bump = (ultDensity(0) * ultDensity(3) - ultDensity(1) * ultDensity(2)) / (ultDensity(0) + ultDensity(1) + ultDensity(2) + ultDensity(3))
        If Double.IsInfinity(Bump) Or Double.IsNaN(Bump) Then Exit Sub
        Dim a11 As Double = ultDensity(0) - Bump
        Dim a12 As Double = ultDensity(2) + Bump
        Dim a21 As Double = ultDensity(1) + Bump
        Dim a22 As Double = ultDensity(3) - Bump
        If Abs(a11) < 0.001 Or Abs(a12) < 0.001 Or Abs(a21) < 0.001 Or Abs(a22) < 0.001 Then Exit Sub 'If the bump is extremely big or small, better don't change. We don't want to create dense dot region or sparse dot region.

        ' calculating the shape parameter X, Y, phi, area
        ' Here we use ultDensity to generate the bent pattern
        Dim sArea As Double = mDensityMaps(PatternID).ShapeInfo.Area() * mDensityMaps(PatternID).BumpAreaRatio  'Reduce a little in case the colume overlap with the cylinder such that dot shape is symetric. Otherwise, the Clip function will have a bug.
        Dim d01 As Double    'This is the average of three neighboring columes from two adjacent row
        Dim d10 As Double    'This is the average of one column from three neighboring rows.
        Dim dd As Double = Sqrt(sArea / a11)
        Dim temp1 As Double = Sqrt(sArea * a11 / (a12 ^ 2))
        Dim temp2 As Double = Sqrt(sArea * (a12 ^ 2) / (a22 ^ 2) / a11)

        Dim r As RectangleF = mDensityMaps(PatternID).GetCellRectangle(XID, YID)
        Dim width As Double = r.Width
        Dim height As Double = r.Height

        ' nx is rounded to a multiple of three. With width 9 and dd = temp1 = 1, 2 * 9 / (0.5 +
        ' 0.5) / 3 = 6, so nx = 18, and d1 below gets 18 / 3 * 2 = 12 entries.
        Dim nx As Integer = CInt(2 * Abs(width) / (dd / 2 + temp1 / 2) / 3) * 3  'nx is at least an odd number, always 1 smaller than devided first or last cell by 2 (now half cell change to full cell. adding back half cell at each side). => nx >= nomial nx
        Dim ny As Integer = CInt(2 * Abs(height) / (dd + temp2))
        d01 = (temp1 / 2 - dd / 2) / (nx - 1)  'increment to dimenstion 1
        d10 = (temp2 - dd) / (ny - 1) 'increment to dimenstion 2
        Dim sh As clsDotMap = mPatterns(PatternID).GetDotMap(XID, YID)
        Dim cx As Double = r.X
        Dim cy As Double = r.Y
        Dim d1(CInt(nx / 3 * 2 - 1)) As Double 'These two arrays contain the bump radius based on linear interpolation, this is the input of the Texture.BumpSing() function
        Dim d2(ny - 1) As Double
        Dim total As Double = 0
        Dim counter As Integer = 0
        ' Steps by three and writes two entries each time. In the example, i runs 1, 4, ..., 16,
        ' so six passes fill d1(0) to d1(11). With d01 = 0 the entries alternate between 1 and
        ' 0.5, for a total of 9, so the rescale factor is 1.
        For i As Integer = 1 To nx Step 3
            d1(counter) = mDensityMaps(PatternID).XAxisOrientation * (dd + (2 * i - 1) * d01)
            d1(counter + 1) = mDensityMaps(PatternID).XAxisOrientation * (dd / 2 + (i + 1) * d01)
            total = total + d1(counter) + d1(counter + 1)
            counter = counter + 2

        Next

        ' Rescales so that the magnitudes in d1 sum to the cell width, keeping the orientation
        ' sign.
        Dim scalar As Double = Abs(width / total)
        For i As Integer = 1 To UBound(d1) + 1
            d1(i - 1) = d1(i - 1) * scalar 'Rescaling the total to make it equal to the original mapsize
        Next

        total = 0
        For i As Integer = 1 To ny
            d2(i - 1) = mDensityMaps(PatternID).YAxisOrientation * (dd + (i - 1) * d10)
            total = total + d2(i - 1)
        Next
        scalar = Abs(height / total)
        For i As Integer = 1 To ny
            d2(i - 1) = d2(i - 1) * scalar
        Next
        mPatterns(PatternID).GenerateSingleCellPatternByBumpArray(XID, YID, d1, d2, width, height, cx, cy, mDensityMaps(PatternID).DistributionType, mDensityMaps(PatternID).ShapeInfo)

    End Sub
    Private Sub Swap(ByRef A As Double, ByRef B As Double)
        Dim tmp As Double = A
        A = B
        B = tmp
    End Sub
    ''' <summary>
    ''' Rebuilds one grid cell with spacing d at its centre, changing step by step toward each edge
    ''' until it reaches the spacing implied by the average of this cell and the neighbour on that
    ''' side. Only the four edge-sharing cells count as neighbours. At the map border, the current
    ''' density stands in for a missing neighbour.
    ''' </summary>
    Private Sub SmoothByCentralExpansionAlgo(ByVal PatternID As Integer, ByVal XID As Integer, ByVal YID As Integer)
        Dim d1(), d2() As Double 'These two arrays contain the bump radius based on  constant shift, this is the input of the Texture.BumpSign() funtion
        Dim height As Double
        Dim width As Double
        Dim counter As Integer
        Dim CurrentDensity As Double
        Dim LeftDensity As Double
        Dim RightDensity As Double
        Dim TopDensity As Double
        Dim BottomDensity As Double
        CurrentDensity = mDensityMaps(PatternID).GetSingleDensity(XID, YID)
        If YID = 0 Then
            TopDensity = CurrentDensity
        Else
            TopDensity = mDensityMaps(PatternID).GetSingleDensity(XID, YID - 1)
        End If
        If XID = mDensityMaps(PatternID).DensityMapDimX Then
            RightDensity = CurrentDensity
        Else
            RightDensity = mDensityMaps(PatternID).GetSingleDensity(XID + 1, YID)
        End If

        If YID = mDensityMaps(PatternID).DensityMapDimY Then
            BottomDensity = CurrentDensity
        Else
            BottomDensity = mDensityMaps(PatternID).GetSingleDensity(XID, YID + 1)
        End If
        If XID = 0 Then
            LeftDensity = CurrentDensity
        Else
            LeftDensity = mDensityMaps(PatternID).GetSingleDensity(XID - 1, YID)
        End If

        Dim ave_l As Double = (CurrentDensity + LeftDensity) / 2
        Dim ave_r As Double = (CurrentDensity + RightDensity) / 2
        Dim ave_t As Double = (CurrentDensity + TopDensity) / 2
        Dim ave_b As Double = (CurrentDensity + BottomDensity) / 2

        ' These checks come before any division by the density or by an average below; a zero in
        ' any of them leaves the cell unchanged.
        If CurrentDensity = 0 Then
            Exit Sub
        End If
        If ave_l = 0 Then Exit Sub
        If ave_r = 0 Then Exit Sub
        If ave_t = 0 Then Exit Sub
        If ave_b = 0 Then Exit Sub


        Dim bump_L As Double
        Dim bump_R As Double
        Dim bump_U As Double
        Dim bump_D As Double


        Dim area As Double
        Dim d As Double
        Dim d_l As Double
        Dim d_r As Double
        Dim d_u As Double
        Dim d_d As Double


        area = mDensityMaps(PatternID).ShapeInfo.Area
        ' d is the spacing for the current density. Each side spacing is set so that d * d_side =
        ' area / average, which makes the product match that side's average density. For area 1,
        ' current density 1 and a left average of 0.5, d = 1 and d_l = 2.
        d = Sqrt(area / CurrentDensity)
        d_l = area / ave_l / d
        d_r = area / ave_r / d
        d_u = area / ave_t / d
        d_d = area / ave_b / d

        Dim s As RectangleF = mDensityMaps(PatternID).GetCellRectangle(XID, YID)
        width = Abs(s.Width)
        height = Abs(s.Height)

        Dim nx_u As Integer
        Dim nx_d As Integer
        Dim ny_l As Integer
        Dim ny_r As Integer

        ' The vertical counts and increments use the cell height with the spacings for the YID - 1
        ' and YID + 1 sides. The horizontal ones use the width with the left and right spacings.
        nx_u = CInt((height + d) / (d + d_u))
        bump_U = ((d_u ^ 2 - d ^ 2) / (height - d_u))

        nx_d = CInt((height + d) / (d + d_d))
        bump_D = ((d_d ^ 2 - d ^ 2) / (height - d_d))

        ny_r = CInt((width + d) / (d + d_r))
        bump_R = ((d_r ^ 2 - d ^ 2) / (width - d_r))

        ' Each count is the half-extent plus d, divided by the mean step. With width 10, d = 1 and
        ' d_l = 2, ny_l = CInt(11 / 3) = 4. The bump is the increase per step, here bump_L = (4 -
        ' 1) / (10 - 2) = 0.375.
        ny_l = CInt((width + d) / (d + d_l))
        bump_L = ((d_l ^ 2 - d ^ 2) / (width - d_l))

        ' Both halves share the centre entry, so the arrays hold ny_l + ny_r - 1 and nx_d + nx_u -
        ' 1 entries. ReDim takes the upper bound, hence the - 2.
        ReDim d1(ny_l + ny_r - 2)
        ReDim d2(nx_d + nx_u - 2)


        counter = 0
        Dim total As Double = 0
        ' The left half is written from the outer edge inward and ends with spacing d at n = 1.
        ' The right half starts at n = 2, so that centre entry is not repeated. In the example,
        ' the left entries are 2.125, 1.75, 1.375 and 1.
        For n As Integer = ny_l To 1 Step -1
            d1(counter) = mDensityMaps(PatternID).XAxisOrientation * (d + (n - 1) * bump_L)
            total = total + Abs(d1(counter))
            counter = counter + 1
        Next

        For n As Integer = 2 To ny_r
            d1(counter) = mDensityMaps(PatternID).XAxisOrientation * (d + (n - 1) * bump_R)
            total = total + Abs(d1(counter))
            counter = counter + 1
        Next

        ' width was made positive with Abs, so the factor is positive. It keeps each entry's
        ' orientation sign while the magnitudes sum to the width.
        Dim scalar As Double = width / total
        For i As Integer = 0 To UBound(d1)
            d1(i) = d1(i) * scalar
        Next

        counter = 0
        total = 0
        ' Vertical spacings are built the same way: first from the YID - 1 side inward to the
        ' centre, then outward toward the YID + 1 side.
        For n As Integer = nx_u To 1 Step -1
            d2(counter) = mDensityMaps(PatternID).YAxisOrientation * (d + (n - 1) * bump_U)
            total = total + Abs(d2(counter))
            counter = counter + 1
        Next

        For n As Integer = 2 To nx_d
            d2(counter) = mDensityMaps(PatternID).YAxisOrientation * (d + (n - 1) * bump_D)
            total = total + Abs(d2(counter))
            counter = counter + 1
        Next

        scalar = height / total
        For i As Integer = 0 To UBound(d2)
            d2(i) = d2(i) * scalar
        Next

        Dim cx As Double = s.X
        Dim cy As Double = s.Y
        mPatterns(PatternID).GenerateSingleCellPatternByBumpArray(XID, YID, d1, d2, width, height, cx, cy, mDensityMaps(PatternID).DistributionType, mDensityMaps(PatternID).ShapeInfo)

    End Sub

    ''' <summary>
    ''' Builds a 3 by 3 grid of target densities for one cell and hands it, with the cell rectangle
    ''' and the axis orientations, to the pattern's advanced central-expansion generator. A zero
    ''' density leaves the cell unchanged. Border neighbours are filled as in SmoothBySolnoRaAlgo.
    ''' </summary>
    Private Sub SmoothByAdvancedCentralExpansionAlgo(ByVal PatternID As Integer, ByVal XID As Integer, ByVal YID As Integer)
        Dim s As RectangleF
        Dim width As Double
        Dim height As Double

        Dim DenMap(2, 2) As Double
        Dim i, j As Integer
        'Construct a density map with a node less map begin taken out
        'First check if the density value is zero. If so, return
        DenMap(1, 1) = mDensityMaps(PatternID).GetSingleDensity(XID, YID)
        If DenMap(1, 1) = 0 Then Exit Sub


        For i = -1 To 1
            For j = -1 To 1
                If (XID + i < 0 Or XID + i > mDensityMaps(PatternID).DensityMapDimX) And (YID + j < 0 Or YID + j > mDensityMaps(PatternID).DensityMapDimY) Then 'both x and y are off the map 
                    DenMap(i + 1, j + 1) = DenMap(1, 1)
                ElseIf (XID + i >= 0 And XID + i <= mDensityMaps(PatternID).DensityMapDimX) And (YID + j < 0 Or YID + j > mDensityMaps(PatternID).DensityMapDimY) Then 'only y is off the map
                    DenMap(i + 1, j + 1) = mDensityMaps(PatternID).GetSingleDensity(XID + i, YID)
                ElseIf (XID + i < 0 Or XID + i > mDensityMaps(PatternID).DensityMapDimX) And (YID + j >= 0 And YID + j <= mDensityMaps(PatternID).DensityMapDimY) Then 'only x is off the map
                    DenMap(i + 1, j + 1) = mDensityMaps(PatternID).GetSingleDensity(XID, YID + j)
                Else
                    DenMap(i + 1, j + 1) = mDensityMaps(PatternID).GetSingleDensity(XID + i, YID + j)
                End If
            Next j
        Next i

        ' Corners average the four cells that meet at that corner, edge midpoints average the cell
        ' with its edge neighbour, and the centre is the cell's own density. For example, with the
        ' current cell at 1 and its right neighbour at 3, ultDensity(2, 1) is 2.
        Dim ultDensity(2, 2) As Double
        ultDensity(0, 0) = (DenMap(0, 0) + DenMap(1, 0) + DenMap(0, 1) + DenMap(1, 1)) / 4.0
        ultDensity(1, 0) = (DenMap(1, 0) + DenMap(1, 1)) / 2.0
        ultDensity(2, 0) = (DenMap(1, 0) + DenMap(2, 0) + DenMap(1, 1) + DenMap(2, 1)) / 4.0

        ultDensity(0, 1) = (DenMap(0, 1) + DenMap(1, 1)) / 2.0
        ultDensity(1, 1) = DenMap(1, 1)
        ultDensity(2, 1) = (DenMap(1, 1) + DenMap(2, 1)) / 2.0

        ultDensity(0, 2) = (DenMap(0, 1) + DenMap(1, 1) + DenMap(0, 2) + DenMap(1, 2)) / 4.0
        ultDensity(1, 2) = (DenMap(1, 1) + DenMap(1, 2)) / 2.0
        ultDensity(2, 2) = (DenMap(1, 1) + DenMap(2, 1) + DenMap(1, 2) + DenMap(2, 2)) / 4.0

        ' calculating the shape parameter X, Y, phi, area
        ' Here we use ultDensity to generate the bent pattern
        s = mDensityMaps(PatternID).GetCellRectangle(XID, YID)
        width = Abs(s.Width)
        height = Abs(s.Height)
        Dim cx As Double = s.X
        Dim cy As Double = s.Y

        mPatterns(PatternID).GenerateSingleCellPatternByAdvancedCentralExpansionAlgo(XID, YID, ultDensity, width, height, cx, cy, mDensityMaps(PatternID).DistributionType, mDensityMaps(PatternID).ShapeInfo, mDensityMaps(PatternID).XAxisOrientation, mDensityMaps(PatternID).YAxisOrientation)

    End Sub
#Region "Drawing Functions"

    ''' <summary>
    ''' Renders the dots of one pattern as filled circles on a 32-bit ARGB bitmap whose longer side
    ''' is Size pixels. A map 20 wide and 10 high at Size 1024 gives 1024 by 512 pixels. A deleted
    ''' pattern gives a 1 by 1 bitmap.
    ''' </summary>
    Public Function DrawTextureImage(ByVal PatternID As Integer, Optional ByVal Size As Integer = 1024) As Bitmap
        Dim app As New WindowsFormsApplicationBase 'use for Doevents
        If mPatterns(PatternID).Deleted Then Return New Bitmap(1, 1)

        Dim BM As Bitmap
        If mDensityMaps(PatternID).MapHeight > mDensityMaps(PatternID).MapWidth Then
            BM = New Bitmap(CInt(Size / mDensityMaps(PatternID).MapHeight * mDensityMaps(PatternID).MapWidth), Size, Imaging.PixelFormat.Format32bppArgb)
        Else
            BM = New Bitmap(Size, CInt(Size / mDensityMaps(PatternID).MapWidth * mDensityMaps(PatternID).MapHeight), Imaging.PixelFormat.Format32bppArgb)
        End If


        Dim TotalCellNum As Integer = (mPatterns(PatternID).DimX + 1) * (mPatterns(PatternID).DimY + 1)
        Dim CurrentCellCounter As Integer = 0
        For CellPosX As Integer = 0 To mPatterns(PatternID).DimX ' x direction 
            For CellPosY As Integer = 0 To mPatterns(PatternID).DimY ' y direction 

                Dim DMap As clsDotMap = mPatterns(PatternID).GetDotMap(CellPosX, CellPosY).Clone
                DMap.MoveReaderFlagtoFirst()
                ' GetNextDot is called exactly GetTotalDotNum times per cell, once for each dot
                ' drawn.
                For i As Integer = 1 To DMap.GetTotalDotNum()
                    Dim d As clsDot = DMap.GetNextDot
                    DrawDotOnImage(PatternID, d, BM)
                Next
                CurrentCellCounter = CurrentCellCounter + 1
                ' DoEvents and a progress message after each cell keep the UI responsive during
                ' long renders.
                app.DoEvents()
                RaiseEvent PostMessage("Drawing Texture Map", "progress", CurrentCellCounter, TotalCellNum)
            Next
        Next
        RaiseEvent PostMessage("Drawing Texture Map", "progress-done", CurrentCellCounter, TotalCellNum)
        Return BM
    End Function
    ''' <summary>
    ''' Renders the same dots as DrawTextureImage on a bitmap in the default pixel format, then
    ''' draws light grey cell borders 5 pixels wide over the dots. The progress total has one extra
    ''' step for the frame, counted just before "progress-done".
    ''' </summary>
    Public Function DrawTextureImageWithFrame(ByVal PatternID As Integer, Optional ByVal Size As Integer = 1024) As Bitmap
        Dim app As New WindowsFormsApplicationBase 'use for Doevents
        If mPatterns(PatternID).Deleted Then Return New Bitmap(1, 1)

        Dim BM As Bitmap
        If mDensityMaps(PatternID).MapHeight > mDensityMaps(PatternID).MapWidth Then
            BM = New Bitmap(CInt(Size * mDensityMaps(PatternID).MapWidth / mDensityMaps(PatternID).MapHeight), Size)
        Else
            BM = New Bitmap(Size, CInt(Size * mDensityMaps(PatternID).MapHeight / mDensityMaps(PatternID).MapWidth))
        End If

        'Draw the frame, need to convert coodinate between real and image.
        Dim g As Graphics
        Dim s As RectangleF

        Dim startP As Point
        Dim EndP As Point
        Dim aPen As Pen

        'Draw Dots
        Dim TotalCellNum As Integer = (mPatterns(PatternID).DimX + 1) * (mPatterns(PatternID).DimY + 1) + 1
        Dim CurrentCellCounter As Integer = 0
        RaiseEvent PostMessage("Drawing Texture Map", "progress", CurrentCellCounter, TotalCellNum)
        For CellPosX As Integer = 0 To mPatterns(PatternID).DimX ' x direction 
            For CellPosY As Integer = 0 To mPatterns(PatternID).DimY ' y direction 

                Dim DMap As clsDotMap = mPatterns(PatternID).GetDotMap(CellPosX, CellPosY)
                DMap.MoveReaderFlagtoFirst()
                For i As Integer = 1 To DMap.GetTotalDotNum()
                    Dim d As clsDot = DMap.GetNextDot
                    DrawDotOnImage(PatternID, d, BM)
                Next
                CurrentCellCounter = CurrentCellCounter + 1
                app.DoEvents()
                RaiseEvent PostMessage("Drawing Texture Map", "progress", CurrentCellCounter, TotalCellNum)
            Next
        Next


        'Draw Frame
        g = Graphics.FromImage(BM)
        aPen = New Pen(Color.LightGray)
        aPen.Width = 5

        'Use  clsDensityMap variables YAxisOrientation and XAxisOrientation to assign the orientation of Y and X axises. If both are positive then standard reference is used.
        For CellPosX As Integer = 0 To mPatterns(PatternID).DimX ' x direction 
            s = mDensityMaps(PatternID).GetCellRectangle(CellPosX, 0)
            startP = ConvertRealPosToImgPos(PatternID, s.X, s.Y, BM)
            EndP = ConvertRealPosToImgPos(PatternID, s.X, s.Y + CInt(mDensityMaps(PatternID).YAxisOrientation) * mDensityMaps(PatternID).MapHeight, BM)

            ' Applies the same sign flips as DrawDotOnImage, so the lines line up with the dots
            ' for every axis orientation.
            If mDensityMaps(PatternID).YAxisOrientation = clsDensityMap.Ydirection.Upward Then
                startP.Y = startP.Y * -1
                EndP.Y = EndP.Y * -1
            End If
            If mDensityMaps(PatternID).XAxisOrientation = clsDensityMap.Xdirection.Leftward Then
                startP.X = startP.X * -1
                EndP.X = EndP.X * -1
            End If

            g.DrawLine(aPen, startP, EndP)
        Next
        ' s still holds the last column's rectangle from the loop, so this line closes the frame
        ' at that column's far edge.
        startP = ConvertRealPosToImgPos(PatternID, s.Right, s.Y, BM)
        EndP = ConvertRealPosToImgPos(PatternID, s.Right, s.Y + CInt(mDensityMaps(PatternID).YAxisOrientation) * mDensityMaps(PatternID).MapHeight, BM)
        If mDensityMaps(PatternID).YAxisOrientation = clsDensityMap.Ydirection.Upward Then
            startP.Y = startP.Y * -1
            EndP.Y = EndP.Y * -1
        End If
        If mDensityMaps(PatternID).XAxisOrientation = clsDensityMap.Xdirection.Leftward Then
            startP.X = startP.X * -1
            EndP.X = EndP.X * -1
        End If
        g.DrawLine(aPen, startP, EndP)

        ' Draws one horizontal line at the starting edge of each row, across the map width.
        For CellPosY As Integer = 0 To mPatterns(PatternID).DimY ' y direction 
            s = mDensityMaps(PatternID).GetCellRectangle(0, CellPosY)
            startP = ConvertRealPosToImgPos(PatternID, s.X, s.Y, BM)
            EndP = ConvertRealPosToImgPos(PatternID, s.X + CInt(mDensityMaps(PatternID).XAxisOrientation) * mDensityMaps(PatternID).MapWidth, s.Y, BM)
            If mDensityMaps(PatternID).YAxisOrientation = clsDensityMap.Ydirection.Upward Then
                startP.Y = startP.Y * -1
                EndP.Y = EndP.Y * -1
            End If
            If mDensityMaps(PatternID).XAxisOrientation = clsDensityMap.Xdirection.Leftward Then
                startP.X = startP.X * -1
                EndP.X = EndP.X * -1
            End If
            g.DrawLine(aPen, startP, EndP)
        Next
        ' s now holds the last row's rectangle, so this line closes the frame at its bottom.
        startP = ConvertRealPosToImgPos(PatternID, s.X, s.Bottom, BM)
        EndP = ConvertRealPosToImgPos(PatternID, s.X + CInt(mDensityMaps(PatternID).XAxisOrientation) * mDensityMaps(PatternID).MapWidth, s.Bottom, BM)
        If mDensityMaps(PatternID).YAxisOrientation = clsDensityMap.Ydirection.Upward Then
            startP.Y = startP.Y * -1
            EndP.Y = EndP.Y * -1
        End If
        If mDensityMaps(PatternID).XAxisOrientation = clsDensityMap.Xdirection.Leftward Then
            startP.X = startP.X * -1
            EndP.X = EndP.X * -1
        End If
        g.DrawLine(aPen, startP, EndP)


        CurrentCellCounter = CurrentCellCounter + 1
        RaiseEvent PostMessage("Drawing Texture Map", "progress-done", CurrentCellCounter, TotalCellNum)
        g.Dispose()

        Return BM
    End Function
    ''' <summary>
    ''' Maps a map position to pixels by offsetting from the origin, applying the axis orientation
    ''' value and scaling map size to bitmap size. With origin 0, an orientation value of 1, bitmap
    ''' width 1024 and map width 20, X = 5 gives ix = 256. The callers flip signs afterwards for
    ''' upward or leftward axes.
    ''' </summary>
    Private Function ConvertRealPosToImgPos(ByVal PatternID As Integer, ByVal X As Double, ByVal Y As Double, ByVal BitMap As Bitmap) As Point
        Dim ix As Integer = CInt((X - mDensityMaps(PatternID).OriginX) * CInt(mDensityMaps(PatternID).XAxisOrientation) * BitMap.Width / mDensityMaps(PatternID).MapWidth)
        Dim iy As Integer = CInt((Y - mDensityMaps(PatternID).OriginY) * CInt(mDensityMaps(PatternID).YAxisOrientation) * BitMap.Height / mDensityMaps(PatternID).MapHeight)
        Dim p As New Point(ix, iy)
        Return p
    End Function
    ''' <summary>
    ''' Bumps are drawn blue and holes red. The pixel radius scales the projected radius by bitmap
    ''' height over map height: height 512, map height 10 and projected radius 0.1 give CInt(5.12) =
    ''' 5. A Graphics is created and disposed for each dot.
    ''' </summary>
    Private Sub DrawDotOnImage(ByVal PatternID As Integer, ByVal Dot As clsDot, ByRef BM As Bitmap)
        Dim Posix As Point = ConvertRealPosToImgPos(PatternID, Dot.X, Dot.Y, BM)
        Dim Brush As New SolidBrush(Color.Blue)
        If Dot.ShapeInfo.BumpSign = clsShapeInfo.BumpSigns.Hole Then
            Brush.Color = Color.Red
        End If

        Dim Graph As Graphics = Graphics.FromImage(BM)
        Dim r As Integer = CInt(BM.Height * Dot.ShapeInfo.ProjectedRadius / mDensityMaps(PatternID).MapHeight)

        If mDensityMaps(PatternID).YAxisOrientation = clsDensityMap.Ydirection.Upward Then Posix.Y = -1 * Posix.Y
        If mDensityMaps(PatternID).XAxisOrientation = clsDensityMap.Xdirection.Leftward Then Posix.X = -1 * Posix.X

        Graph.FillEllipse(Brush, Posix.X - r, Posix.Y - r, 2 * r, 2 * r)
        Graph.Dispose()
    End Sub


#End Region


    ''' <summary>
    ''' Stores the result of NewDenMap.Clone, not the caller's instance, and does not regenerate the
    ''' pattern. The dots at that index stay as they were until RefreshPatterns or another
    ''' regeneration runs. Name and Deleted come from the clone.
    ''' </summary>
    Public Sub SetDensityMap(ByVal PatternID As Integer, ByVal NewDenMap As clsDensityMap)
        mDensityMaps(PatternID) = NewDenMap.Clone
    End Sub

End Class
