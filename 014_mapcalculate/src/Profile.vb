' Holds a node's X and Y position, its view orientation and two arrays, ratioXY and mZ, that must
' have equal lengths; SetValue and Clone copy the arrays, so the result does not share them with
' the source.
Imports System.Math

<Serializable()> Public Structure Profile
    Public X As Double
    Public Y As Double
    Public View As ViewModes
    Public ratioXY() As Double
    Public mZ() As Double
    Public Sub New(ByVal index As Integer)
        View = ViewModes.Horizontal
        ' ReDim takes an upper bound, so New(3) gives four entries in each array.
        ReDim ratioXY(index), mZ(index)
    End Sub

    Public Sub SetValue(ByVal nodeX As Double, ByVal nodeY As Double, ByVal ViewMode As ViewModes, ByVal XY() As Double, ByVal Z() As Double)
        ' Mismatched lengths leave every field unchanged.
        If XY.Length <> Z.Length Then Exit Sub
        X = nodeX : Y = nodeY : View = ViewMode
        ratioXY = XY.Clone : mZ = Z.Clone
    End Sub
    Public Function Clone() As Profile
        ' SetValue would throw when reading the Length of a Nothing array, so these fields are
        ' copied directly.
        If ratioXY Is Nothing OrElse mZ Is Nothing Then
            Clone.X = X : Clone.Y = Y : Clone.View = View
            If ratioXY IsNot Nothing Then Clone.ratioXY = ratioXY.Clone
            If mZ IsNot Nothing Then Clone.mZ = mZ.Clone
            Exit Function
        End If
        Clone.SetValue(X, Y, View, ratioXY, mZ)
    End Function
End Structure
