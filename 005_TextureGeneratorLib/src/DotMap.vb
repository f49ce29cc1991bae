''' <summary>
''' Stores texture dots and sorts them into concentric rings around a centre point so that lookups
''' only scan nearby rings. clsDotCollector wraps a 1-based Collection of dots, and the position of
''' a dot in that collection is its ID. clsDotMap keeps an array of these collectors, where the ring
''' index is the dot's distance from (mX0, mY0) divided by mRstep and truncated. A global dot ID
''' counts through the rings in index order: all dots in the earlier rings come first, then the
''' position inside the ring. A reader cursor (ring index, position in ring, end flag) walks the
''' dots in that same order, and MoveReaderFlagtoFirst resets it to the first dot.
''' </summary>
<Serializable()> Public Class clsDotCollector
    ''' <summary>
    ''' Dots are kept in Collection order, so IDs are 1-based positions. Removing a dot shifts every
    ''' later ID down by one.
    ''' </summary>
    Private mDotCol As New Collection
    Private mDotID() As Long

    ''' <summary>
    ''' 相が含むドットの数
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private mDotsNum As Long
    ''' <summary>
    ''' The count comes straight from the collection, so it always matches what GetDot and
    ''' GetAllDots can reach.
    ''' </summary>
    Public ReadOnly Property DotsNum() As Long
        Get
            Return mDotCol.Count
        End Get
    End Property
    Public Sub New()
        mDotsNum = 0
    End Sub
    ''' <summary>
    ''' Each dot is cloned here, so changes the caller makes to the source array later do not reach
    ''' this collector.
    ''' </summary>
    Public Sub New(ByVal dots() As clsDot)
        mDotsNum = 0
        If dots Is Nothing Then Exit Sub
        Dim i As Long
        For i = 0 To dots.Length - 1
            mDotCol.Add(dots(i).Clone)
        Next i
    End Sub
    ''' <summary>
    ''' Copies the inclusive index range startID..endID of the 0-based array. Unlike the other
    ''' constructor, this one stores the caller's own dot objects rather than clones.
    ''' </summary>
    Public Sub New(ByVal dots() As clsDot, ByVal startID As Integer, ByVal endID As Integer)
        mDotsNum = 0
        If dots Is Nothing Then Exit Sub
        If startID > endID Then Exit Sub
        Dim i As Integer
        For i = startID To endID
            mDotCol.Add(dots(i))
        Next i
    End Sub
    ''' <summary>
    ''' Makes a deep copy by a BinaryFormatter round trip through memory. The copy shares no dot
    ''' objects with the original.
    ''' </summary>
    Public Function Clone() As clsDotCollector
        Dim ms As New IO.MemoryStream
        Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        bf.Serialize(ms, Me)
        ' The stream must be rewound before Deserialize, because writing left the position at the
        ' end.
        ms.Position = 0
        Clone = bf.Deserialize(ms)
    End Function
    Public Sub RemoveAll()
        mDotCol = New Collection
    End Sub

    ''' <summary>
    ''' 新しいドットを加える
    ''' </summary>
    ''' <param name="newDot">加えたいドット</param>
    ''' <returns>現全数量</returns>
    ''' <remarks></remarks>
    Public Function AddDot(ByVal newDot As clsDot) As Integer
        mDotCol.Add(newDot)
        AddDot = mDotCol.Count
    End Function

    ''' <summary>
    ''' Adds each dot by reference in array order. Returns -1 for a Nothing array, otherwise 0, and
    ''' not the new count the single-dot overload gives.
    ''' </summary>
    Public Function AddDot(ByVal DotList As clsDot()) As Integer
        Dim i As Integer
        If DotList Is Nothing Then Return -1
        For i = 0 To DotList.Length - 1
            AddDot(DotList(i))
        Next i
        Return 0
    End Function

    ''' <summary>
    ''' IDによってドットを削除する
    ''' </summary>
    ''' <param name="ID">ドットID</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RemoveDot(ByVal ID As Integer) As Integer
        '单一ドッドの削除
        If ID > mDotCol.Count Then Return -1
        ' An integer argument removes by 1-based position. The dots after it move up one place.
        mDotCol.Remove(ID)
        RemoveDot = 0
    End Function

    ''' <summary>
    ''' 特定のドットは存在していないならデテスト
    ''' </summary>
    ''' <param name="TargetDot">ターゲットドット</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RemoveDot(ByVal TargetDot As clsDot) As Integer
        Dim DotID As Integer
        ' Matching uses the centre-tolerance rule in GetDotID, so this removes the first stored
        ' dot lying close to TargetDot's centre, even if it is a different object.
        DotID = GetDotID(TargetDot)
        If DotID >= 0 Then
            mDotCol.Remove(DotID)
            Return 0
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' 完全に指定の長方形領域の内部にあるドットを削除する
    ''' </summary>
    ''' <param name="x1">左上点の水平座標</param>
    ''' <param name="y1">左上点の垂直座標</param>
    ''' <param name="x2">右下点の水平座標</param>
    ''' <param name="y2">右下点の垂直座標</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RemoveDot(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Integer
        Dim RemovedDotCount As Integer = 0
        ' i is the live index and c only counts the passes. After a Remove, the next dot slides
        ' into index i, so i advances only when a dot is kept. Example with A, B, C where only B
        ' is inside: pass 1 keeps A and i becomes 2; pass 2 removes B; pass 3 reads C at index 2.
        Dim i As Integer = 1
        Dim d As New clsDot
        For c = 1 To mDotCol.Count
            d = mDotCol.Item(i)
            If d.IsFullyInsideBox(x1, y1, x2, y2) Then
                mDotCol.Remove(i)
                RemovedDotCount += 1
            Else
                i += 1
            End If
        Next c
        Return RemovedDotCount
    End Function

    ''' <summary>
    ''' 完全に指定の長方形領域の内部にあるドットのIDを返す
    ''' </summary>
    ''' <param name="x1">左上点の水平座標</param>
    ''' <param name="y1">左上点の垂直座標</param>
    ''' <param name="x2">右下点の水平座標</param>
    ''' <param name="y2">右下点の垂直座標</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDotID(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Integer()
        ' Collects the 1-based IDs of the matching dots in collection order. When nothing matches,
        ' the result is the one-element array {-1}, never an empty array.
        Dim DotID(0) As Integer
        Dim NearDotNum As Integer = 0
        Dim d As New clsDot
        For c = 1 To mDotCol.Count
            d = mDotCol.Item(c)
            If d.IsFullyInsideBox(x1, y1, x2, y2) Then
                ReDim Preserve DotID(NearDotNum)
                DotID(NearDotNum) = c
                NearDotNum += 1
            End If
        Next c
        If NearDotNum = 0 Then DotID(0) = -1
        Return DotID
    End Function

    ''' <summary>
    ''' ドットのIDを返す
    ''' </summary>
    ''' <param name="TargetDot">ターゲットドット</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDotID(ByVal TargetDot As clsDot) As Integer
        Dim i As Long
        Dim d As New clsDot
        Dim distance As Double
        For i = 1 To mDotCol.Count
            d = mDotCol(i)
            distance = Math.Sqrt((TargetDot.X - d.X) ^ 2 + (TargetDot.Y - d.Y) ^ 2)
            ' The tolerance scales with the target's radius: a radius of 50 accepts a stored dot
            ' whose centre is less than 0.5 away. The first match in collection order wins, and
            ' its 1-based position is returned.
            If distance < TargetDot.Radius / 100.0 Then Return i
        Next i
        Return -1
    End Function

    ''' <summary>
    ''' 単一のドットを返す
    ''' </summary>
    ''' <param name="ID">ドットID</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDot(ByVal ID As Integer) As clsDot
        ' IDs above the count give Nothing. The returned dot is the stored object itself, so
        ' changing it changes the collector's contents.
        If ID > mDotCol.Count Then Return Nothing
        Dim d As New clsDot
        d = mDotCol(ID)
        Return d
    End Function

    ''' <summary>
    ''' 全てのドットを返す
    ''' </summary>
    ''' <returns>Dotsは全てのドット</returns>
    ''' <remarks></remarks>
    Public Function GetAllDots() As clsDot()
        ' For an empty collection this declares Dots(-1), which is a zero-length array. The
        ' elements are the stored objects, not copies.
        Dim Dots(mDotCol.Count - 1) As clsDot
        Dim i As Integer
        For i = 0 To UBound(Dots)
            Dots(i) = mDotCol.Item(i + 1)
        Next
        Return Dots
    End Function

    ''' <summary>
    ''' ドットを設定する
    ''' </summary>
    ''' <param name="ID">ドットID</param>
    ''' <param name="NewDot">設置したいドット</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Sub SetDot(ByVal ID As Integer, ByVal NewDot As clsDot)
        ' Only positions 1..Count are replaced; any other ID leaves the collection untouched.
        If ID > 0 And ID <= mDotCol.Count Then
            mDotCol.Remove(ID)
            ' After the removal, a dot that was last can no longer be inserted before position ID,
            ' so it is appended instead. Example: with 3 dots and ID 3, removal leaves 2, 3 > 2,
            ' and Add puts the new dot back at position 3. Otherwise Add with Before:=ID puts it
            ' back in the same slot.
            If ID > mDotCol.Count Then
                mDotCol.Add(NewDot)
            Else
                mDotCol.Add(NewDot, , ID)
            End If
        End If
    End Sub
End Class

<Serializable()> Public Class clsDotMap
    ''' <summary>
    ''' Index k holds the dots whose centre distance d satisfies Fix(d / mRstep) = k. Slots can be
    ''' Nothing until a dot lands there, so the loops below check for Nothing before use.
    ''' </summary>
    Private mDotCollectors() As clsDotCollector
    ''' <summary>
    ''' Reader cursor: the ring index is 0-based, while mCurrentMinorID is the 1-based position
    ''' inside that ring.
    ''' </summary>
    Private mCurrentMajorID As Integer = 0
    Private mCurrentMinorID As Integer = 1
    Private mRstep As Double = 0
    ''' <summary>
    ''' When False, GetRID returns 0 for everything, so every dot goes into ring 0 and the centre
    ''' and step have no effect on where dots are stored.
    ''' </summary>
    Private mDotSorting As Boolean = False
    Private mX0 As Double = 0#
    Private mY0 As Double = 0#
    ''' <summary>
    ''' Set once GetNextDot has handed out the last dot, or once MoveReaderFlagtoFirst finds no dots
    ''' at all.
    ''' </summary>
    Private mEOD As Boolean = False

    ''' <summary>
    ''' 現在読み込んでいるドットのID。
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CurrentDotID() As Int32
        Get
            ' Adds up the dot counts of every ring before the cursor's ring, then the position
            ' inside it. With rings of 3 and 4 dots and the cursor at ring 1, dot 2, the result is
            ' 3 + 2 = 5.
            Dim ID As Integer = 0
            If mCurrentMajorID > 0 Then
                For i As Integer = 0 To mCurrentMajorID - 1
                    If Not mDotCollectors(i) Is Nothing Then
                        ID += mDotCollectors(i).DotsNum
                    End If
                Next i
            End If
            ID += mCurrentMinorID
            Return ID
        End Get
        Set(value As Int32)
            ' Only value 1 goes through MoveReaderFlagtoFirst, which also refreshes mEOD. Other
            ' values move the cursor without touching the end flag.
            If value = 1 Then
                MoveReaderFlagtoFirst()
            Else
                Dim tempID As Integer = 0
                For i As Integer = 0 To mDotCollectors.Length - 1
                    If Not mDotCollectors(i) Is Nothing Then
                        tempID += mDotCollectors(i).DotsNum
                    End If
                    ' Picks the first ring whose running total reaches value. With rings of 3 and
                    ' 4 dots, value 5 gives ring 1, dot 5 - 3 = 2. A value past the total leaves
                    ' the cursor where it was.
                    If tempID >= value Then
                        tempID -= mDotCollectors(i).DotsNum
                        mCurrentMajorID = i
                        mCurrentMinorID = value - tempID
                        Return
                    End If
                Next i

            End If
        End Set
    End Property

    ''' <summary>
    ''' ドットの検索は終了かどうか
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property EndOfDot() As Boolean
        Get
            Return mEOD
        End Get
    End Property

    ''' <summary>
    ''' ドットの検索操作を最初に戻す
    ''' </summary>
    ''' <remarks></remarks>
    Sub MoveReaderFlagtoFirst()
        Dim bNext As Boolean = False

        ' Finds the lowest ring index that holds at least one dot. Empty and Nothing slots are
        ' skipped so the cursor never points at a missing dot.
        For i As Integer = 0 To UBound(mDotCollectors)
            If Not mDotCollectors(i) Is Nothing Then
                If mDotCollectors(i).DotsNum > 0 Then
                    mCurrentMajorID = i
                    mCurrentMinorID = 1
                    bNext = True
                    mEOD = False
                    Exit For
                End If
            End If
        Next i
        If Not bNext Then
            mEOD = True
        End If
    End Sub


    ''' <summary>
    ''' Sorting is off here, so every dot lands in the single collector that is created up front.
    ''' </summary>
    Public Sub New()
        ReDim mDotCollectors(0)
        mDotCollectors(0) = New clsDotCollector
        mDotSorting = False
    End Sub

    ''' <summary>
    ''' Slot 0 is left Nothing. AppendDotMaps and ResetDotMaps create collectors on demand and grow
    ''' the array to the ring index they need.
    ''' </summary>
    Public Sub New(ByVal X0 As Double, ByVal Y0 As Double, ByVal Rstep As Double)
        'Rstepは各ドットコレクタの差し渡し
        mX0 = X0
        mY0 = Y0
        mRstep = Rstep
        ReDim mDotCollectors(0)
        mDotSorting = True
    End Sub

    ''' <summary>
    ''' Stores a centre but leaves sorting off, so dots still all go into ring 0. The neighbour
    ''' searches then scan only ring 0.
    ''' </summary>
    Public Sub New(ByVal X0 As Double, ByVal Y0 As Double)
        mX0 = X0
        mY0 = Y0
        ReDim mDotCollectors(0)
        mDotSorting = False
    End Sub

    ''' <summary>
    ''' clsDotMapのシリアライゼーションのコピーを返す
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Clone() As clsDotMap
        ' The serialized copy includes the reader cursor and the end flag, so a clone resumes
        ' reading at the same place.
        Dim ms As New IO.MemoryStream
        Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        bf.Serialize(ms, Me)
        ms.Position = 0
        Clone = bf.Deserialize(ms)
    End Function

    ''' <summary>
    ''' 次の単一ドットを返す
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetNextDot() As clsDot
        Dim NewDot As New clsDot
        Dim bNext As Boolean = False
        ' Returns the dot at the cursor and then advances. The call that returns the last dot also
        ' sets mEOD, so the usual loop is: MoveReaderFlagtoFirst, then call GetNextDot until
        ' EndOfDot is True.
        If mEOD Then Return Nothing
        NewDot = mDotCollectors(mCurrentMajorID).GetDot(mCurrentMinorID)

        ' The cursor is on the last dot of its ring, so it jumps to the next ring that holds dots.
        ' Empty and Nothing rings are skipped.
        If mCurrentMinorID = mDotCollectors(mCurrentMajorID).DotsNum Then
            If mCurrentMajorID = UBound(mDotCollectors) Then
                mEOD = True
            Else
                For i As Integer = mCurrentMajorID + 1 To UBound(mDotCollectors)
                    If Not mDotCollectors(i) Is Nothing Then
                        If mDotCollectors(i).DotsNum > 0 Then
                            mCurrentMajorID = i
                            mCurrentMinorID = 1
                            bNext = True
                            Exit For
                        End If
                    End If
                Next i
                If Not bNext Then
                    mEOD = True
                End If
            End If
            Return NewDot
        Else
            mCurrentMinorID += 1
            Return NewDot
        End If
    End Function

    ''' <summary>
    ''' Reads the dot under the cursor without moving it. Unlike GetNextDot, it does not check mEOD.
    ''' </summary>
    Function GetCurrentDot() As clsDot
        Dim CurrentDot As New clsDot
        CurrentDot = mDotCollectors(mCurrentMajorID).GetDot(mCurrentMinorID)
        Return CurrentDot
    End Function

    ''' <summary>
    ''' DotID is the global 1-based ID. The running total finds the ring that contains it, and the
    ''' remainder becomes the position inside that ring. Example: rings of 3 and 4 dots, DotID 6:
    ''' the total reaches 7 at ring 1, and 6 - 3 = 3 gives that ring's third dot.
    ''' </summary>
    Function GetDot(ByVal DotID As Integer) As clsDot
        If DotID < 0 Then Return Nothing
        Dim i As Integer : i = 0
        Dim j As Long : j = 0
        Dim DotNum As Long
        DotNum = 0
        For k As Integer = 0 To mDotCollectors.Length - 1
            If mDotCollectors(k) Is Nothing Then Continue For
            DotNum += mDotCollectors(k).DotsNum
            If DotNum >= DotID Then
                DotNum -= mDotCollectors(k).DotsNum
                i = k
                j = DotID - DotNum
                Exit For
            End If
        Next k

        Return mDotCollectors(i).GetDot(j)
    End Function


    ''' <summary>
    ''' 全てのドットを、独立の配列にして返す。
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetAllDots() As clsDot()
        ' Rings are joined in index order, so array index n holds the dot with global ID n + 1.
        ' The array is new, but its elements are the stored dot objects. With no dots at all, the
        ' result stays Nothing.
        Dim AllDots() As clsDot = Nothing
        Dim InDexDots As clsDot()
        Dim DotIndex As Integer = 0
        For iColl As Integer = 0 To UBound(mDotCollectors)
            If mDotCollectors(iColl) Is Nothing Then GoTo PassThis
            If mDotCollectors(iColl).DotsNum <= 0 Then GoTo PassThis
            ' Grows the array by exactly this ring's count before copying, so DotIndex always
            ' stays within bounds.
            ReDim Preserve AllDots(DotIndex + mDotCollectors(iColl).DotsNum - 1)
            InDexDots = mDotCollectors(iColl).GetAllDots
            For j As Integer = 1 To mDotCollectors(iColl).DotsNum
                AllDots(DotIndex) = InDexDots(j - 1)
                DotIndex += 1
            Next
PassThis:
        Next
        Return AllDots
    End Function

    ''' <summary>
    ''' ドットマップに含まれるドットの全数量を返す
    ''' </summary>
    ''' <returns>返すドット数量</returns>
    ''' <remarks></remarks>
    Function GetTotalDotNum() As Integer
        Dim DotNum As Integer = 0
        For dindex As Integer = 0 To mDotCollectors.Length - 1
            ' As a side effect, empty collectors are created in Nothing slots. After this call
            ' every slot is non-Nothing.
            If mDotCollectors(dindex) Is Nothing Then
                mDotCollectors(dindex) = New clsDotCollector
            End If
            DotNum += mDotCollectors(dindex).DotsNum
        Next dindex
        Return DotNum
    End Function

    ''' <summary>
    ''' あるドットのIDを返す
    ''' </summary>
    ''' <param name="TargetDot">ターゲットドット</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overloads Function GetDotID(ByVal TargetDot As clsDot) As Integer
        GetDotID = -1
        ' Only the ring that TargetDot's own position maps to is searched. A stored dot that
        ' matches within the tolerance but sits across a ring boundary is not found.
        Dim rindex As Integer = GetRID(TargetDot)
        If rindex > UBound(mDotCollectors) OrElse mDotCollectors(rindex) Is Nothing OrElse Not mDotCollectors(rindex).DotsNum > 0 Then
            Return -1
        End If
        Dim cID As Integer = mDotCollectors(rindex).GetDotID(TargetDot)
        ' cID is -1 when there is no match, and in that case the initial -1 is returned. Otherwise
        ' the counts of the earlier rings turn the ring-local position into a global ID.
        If cID > 0 Then
            Dim RID As Integer = 0
            If rindex > 0 Then
                For jndex As Integer = 0 To rindex - 1
                    If Not mDotCollectors(jndex) Is Nothing Then RID += mDotCollectors(jndex).DotsNum
                Next jndex
            End If
            Return RID + cID
        End If

    End Function

    ''' <summary>
    ''' ドットマップの全てのデータをリセットする
    ''' </summary>
    ''' <param name="DotList">新たに設置するドット</param>
    ''' <remarks></remarks>
    Overloads Sub ResetDotMaps(ByVal DotList() As clsDot)
        Dim rindex As Integer
        If DotList Is Nothing Then Return
        ' Replaces all rings with one Nothing slot before refilling them. Dots are stored by
        ' reference, and the reader cursor is left as it was, so call MoveReaderFlagtoFirst before
        ' reading again.
        ReDim mDotCollectors(0)
        For dindex As Integer = 0 To DotList.Length - 1
            rindex = GetRID(DotList(dindex))
            If rindex > UBound(mDotCollectors) Then
                ' Grows the array just far enough to reach this dot's ring. The slots in between
                ' stay Nothing.
                ReDim Preserve mDotCollectors(rindex)
            End If
            If mDotCollectors(rindex) Is Nothing Then mDotCollectors(rindex) = New clsDotCollector
            mDotCollectors(rindex).AddDot(DotList(dindex))
        Next
    End Sub

    ''' <summary>
    ''' ドットマップの全てのデータをリセットする
    ''' </summary>
    ''' <param name="DotCollectors">新たに設置するドットコレクタ</param>
    ''' <remarks></remarks>
    Overloads Sub ResetDotMaps(ByVal DotCollectors() As clsDotCollector)
        ' Ring i of the argument becomes ring i here. Each collector is deep-copied, so later
        ' edits to the caller's collectors have no effect on this map. The ring indices must
        ' follow this map's centre and mRstep for GetDotID and the neighbour searches to find the
        ' dots.
        ReDim mDotCollectors(UBound(DotCollectors))
        For i As Integer = 0 To UBound(mDotCollectors)
            mDotCollectors(i) = DotCollectors(i).Clone
        Next
    End Sub

    ''' <summary>
    ''' ドットマップに新たなドットを加える
    ''' </summary>
    ''' <param name="DotList">新たに加えたいドット</param>
    ''' <remarks></remarks>
    Sub AppendDotMaps(ByVal DotList() As clsDot)
        ' Same ring placement as ResetDotMaps, but the existing rings and dots are kept. Each dot
        ' is appended to the end of its ring.
        Dim rindex As Integer
        If DotList Is Nothing Then Return
        For dindex As Integer = 0 To DotList.Length - 1
            rindex = GetRID(DotList(dindex))
            If rindex > UBound(mDotCollectors) Then
                ReDim Preserve mDotCollectors(rindex)
            End If
            If mDotCollectors(rindex) Is Nothing Then mDotCollectors(rindex) = New clsDotCollector
            mDotCollectors(rindex).AddDot(DotList(dindex))
        Next
    End Sub
    ''' <summary>
    ''' 単一のドットをドットマップに追加する。
    ''' </summary>
    ''' <param name="NewDot"></param>
    ''' <remarks></remarks>
    Sub AppendDot(ByVal NewDot As clsDot)
        If NewDot Is Nothing Then Return
        Dim DotList(0) As clsDot
        ' The dot is cloned, so the map owns its own copy rather than the caller's object.
        DotList(0) = NewDot.Clone
        Call AppendDotMaps(DotList)
    End Sub

    ''' <summary>
    ''' 隣接する外接円を持つドットを返す
    ''' </summary>
    ''' <param name="CenterDot">中心ドット</param>
    ''' <param name="NeighboringRange">隣接閾値 [0.00-1.00]</param>
    ''' <returns>隣接するドット</returns>
    ''' <remarks></remarks>
    Function GetNeighboringDots(ByVal CenterDot As clsDot, ByVal NeighboringRange As Double) As clsDot()
        Dim NeighboringDots() As clsDot = Nothing
        Dim cDistance As Double = Math.Sqrt((CenterDot.X - mX0) ^ 2 + (CenterDot.Y - mY0) ^ 2)
        ' A dot within NeighboringRange of the centre point lies within the same amount of its
        ' centre distance, so only rings StartR..EndR can contain one. Example with Rstep 10,
        ' centre distance 25 and range 3: Fix(2.2) to Fix(2.8) means only ring 2 is scanned.
        Dim StartR As Integer = GetRID(cDistance - NeighboringRange)
        Dim EndR As Integer = GetRID(cDistance + NeighboringRange)

        Dim tempNum As Integer = 0
        Dim TestDot As clsDot
        ' StartR can be negative when the range exceeds the centre distance, and EndR can pass the
        ' last slot, so both are clamped to valid indices.
        For c As Integer = Math.Max(StartR, 0) To Math.Min(EndR, UBound(mDotCollectors))
            If Not mDotCollectors(c) Is Nothing AndAlso mDotCollectors(c).DotsNum > 0 Then
                For d As Integer = 1 To mDotCollectors(c).DotsNum
                    TestDot = mDotCollectors(c).GetDot(d)
                    cDistance = Math.Sqrt((CenterDot.X - TestDot.X) ^ 2 + (CenterDot.Y - TestDot.Y) ^ 2)
                    ' NeighboringRange is compared directly with the centre-to-centre distance, in
                    ' the same units as X and Y. The result holds the stored objects, or Nothing
                    ' when no dot qualifies.
                    If cDistance <= NeighboringRange Then
                        ReDim Preserve NeighboringDots(tempNum)
                        NeighboringDots(tempNum) = TestDot
                        tempNum += 1
                    End If
                Next

            End If
        Next c
        Return NeighboringDots

    End Function

    ''' <summary>
    ''' 隣接する外接円を持つドットを返す (オーバーロード関数)
    ''' </summary>
    ''' <param name="x">中心点のx座標</param>
    ''' <param name="y">中心点のy座標</param>
    ''' <param name="NeighboringRange">隣接閾値 [0.00-1.00]</param>
    ''' <returns>隣接するドット</returns>
    ''' <remarks></remarks>

    Function GetNeighboringDots(ByVal x As Double, ByVal y As Double, ByVal NeighboringRange As Double) As clsDot()
        Dim NeighboringDots() As clsDot = Nothing
        Dim cDistance As Double = Math.Sqrt((x - mX0) ^ 2 + (y - mY0) ^ 2)
        Dim StartR As Integer = GetRID(cDistance - NeighboringRange)
        Dim EndR As Integer = GetRID(cDistance + NeighboringRange)

        Dim tempNum As Integer = 0
        Dim TestDot As clsDot
        ' Walks from slot 0 and skips the slots below StartR, so a negative StartR needs no clamp.
        ' The loop stops once it passes EndR.
        For c As Integer = 0 To mDotCollectors.Length - 1
            If c >= StartR And c <= EndR Then
                ' Unlike the other overload, this one fills Nothing slots inside the scanned range
                ' with empty collectors.
                If mDotCollectors(c) Is Nothing Then
                    mDotCollectors(c) = New clsDotCollector
                End If
                If mDotCollectors(c).DotsNum > 0 Then
                    For d As Integer = 1 To mDotCollectors(c).DotsNum
                        TestDot = mDotCollectors(c).GetDot(d)
                        cDistance = Math.Sqrt((x - TestDot.X) ^ 2 + (y - TestDot.Y) ^ 2)
                        If cDistance <= NeighboringRange Then
                            ReDim Preserve NeighboringDots(tempNum)
                            NeighboringDots(tempNum) = TestDot
                            tempNum += 1
                        End If
                    Next

                End If
            ElseIf c > EndR Then
                Exit For
            End If
        Next c
        Return NeighboringDots

    End Function
    ''' <summary>
    ''' ドットの所属しているドットコレクタのIndexを返す
    ''' </summary>
    ''' <param name="dot">ドット</param>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Private Function GetRID(ByVal dot As clsDot) As Integer
        If Not mDotSorting Then Return 0
        Dim CenterDistance As Double = Math.Sqrt((dot.X - mX0) ^ 2 + (dot.Y - mY0) ^ 2)
        ' Fix truncates toward zero: with mRstep 10, distances 0 to just under 10 map to ring 0,
        ' and 25 maps to ring 2.
        Return Fix(CenterDistance / mRstep)
    End Function
    Private Function GetRID(ByVal PosX As Double, ByVal PosY As Double) As Integer
        If Not mDotSorting Then Return 0
        Dim CenterDistance As Double = Math.Sqrt((PosX - mX0) ^ 2 + (PosY - mY0) ^ 2)
        Return Fix(CenterDistance / mRstep)
    End Function
    Private Function GetRID(ByVal R As Double) As Integer
        If Not mDotSorting Then Return 0
        ' Takes a distance that is already measured. A negative R, as the neighbour searches can
        ' pass, truncates toward zero, so -0.3 gives 0 but -1.5 gives -1.
        Return Fix(R / mRstep)
    End Function
End Class
