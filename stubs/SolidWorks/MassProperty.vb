' Stand-in for SolidWorks (the CAD host), which cannot be had here: the mass properties of a
' document, holding the values it is given.

Namespace SolidWorks.Interop.sldworks

    Public Class MassProperty

        Public IncludeHiddenBodiesOrComponents As Boolean
        Public UseSystemUnits As Boolean
        Public Mass As Double
        Public Density As Double
        Public Volume As Double
        Public SurfaceArea As Double
        ''' <summary>
        ''' X, Y and Z.
        ''' </summary>
        Public CenterOfMass As Double()
        ''' <summary>
        ''' Nine values, row by row: the X row, the Y row, the Z row.
        ''' </summary>
        Public MomentOfInertia As Double()
        ''' <summary>
        ''' Three values.
        ''' </summary>
        Public PrincipalMomentsOfInertia As Double()
        ''' <summary>
        ''' Three axes of three components each.
        ''' </summary>
        Public PrincipalAxes As Double()()

        ''' <summary>
        ''' The values are those given, so there is nothing to compute.
        ''' </summary>
        Public Function Recalculate() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' MomentOfInertia; the add-in asks for one reference frame only.
        ''' </summary>
        Public Function GetMomentOfInertia(ReferenceFrame As Integer) As Double()
            Return MomentOfInertia
        End Function

        ''' <summary>
        ''' The components of principal axis 0, 1 or 2; Nothing for another index or when not given.
        ''' </summary>
        Public ReadOnly Property PrincipalAxesOfInertia(Axis As Integer) As Double()
            Get
                If PrincipalAxes Is Nothing OrElse Axis < 0 OrElse Axis >= PrincipalAxes.Length Then
                    Return Nothing
                End If
                Return PrincipalAxes(Axis)
            End Get
        End Property

    End Class

End Namespace
