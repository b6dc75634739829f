''' <summary>
''' Holds one point of a graph in 3D space, with its neighbor list and the Cost and Predecessor
''' fields that a path search fills in. Equality, hashing and neighbor de-duplication all go by the
''' three coordinates, so two vertices with different Ids at the same position count as equal.
''' Neither flag is set here, and only IsOriginal changes anything in this class, through ToString.
''' </summary>
Public Class Vertex
    '===============Instance Variables===================
    Private Id As Integer
    Public Coordinate(2) As Double
    Public Neighbors As LinkedList(Of Vertex)
    Public Cost As Double
    Public Predecessor As Vertex
    Public IsOriginal As Boolean = False
    Public IsDeprecated As Boolean = False

    '===============Constructors===================
    Public Sub New(ByVal Id As Integer, ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
        Me.Id = Id
        Me.Coordinate(0) = X
        Me.Coordinate(1) = Y
        Me.Coordinate(2) = Z
        ' Cost starts at Integer.MaxValue, so any reachable cost found later compares lower.
        Me.Cost = Integer.MaxValue
        Me.Neighbors = New LinkedList(Of Vertex)
    End Sub

    '===============Properties===================
    Public ReadOnly Property Identity() As Integer
        Get
            Return Id
        End Get
    End Property

    '===============Public Methods===================
    Public Sub AddNeighborList(ByVal v As Vertex)
        Me.Neighbors.AddLast(v)
    End Sub

    Public Sub AddNeighborSet(ByVal v As Vertex)
        ' Contains uses the coordinate-based Equals, so a different vertex at a position already
        ' in the list is skipped.
        If Me.Neighbors.Contains(v) = False Then
            Me.Neighbors.AddLast(v)
        End If
    End Sub

    Public Sub ReplaceNeighborSet(ByVal Neighbor As LinkedList(Of Vertex))
        Me.Neighbors = Neighbor
    End Sub

    '===============Method Overridings===================
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return (Me = CType(obj, Vertex))
    End Function

    Public Shared Operator =(ByVal This As Vertex, ByVal That As Vertex)
        Return This.Coordinate(0) = That.Coordinate(0) AndAlso _
               This.Coordinate(1) = That.Coordinate(1) AndAlso _
               This.Coordinate(2) = That.Coordinate(2)
    End Operator

    Public Shared Operator <>(ByVal This As Vertex, ByVal That As Vertex)
        Return Not (This = That)
    End Operator

    Public Overrides Function ToString() As String
        If (IsOriginal) Then
            ' Identity is printed 1-based: Id 0 at (1,2,3) prints "1 (1, 2, 3)", or "1* (1, 2, 3)"
            ' when the vertex is not original.
            Return (Identity + 1) & " (" & Coordinate(0) & ", " & Coordinate(1) & ", " & _
                    Coordinate(2) & ")"
        Else
            Return (Identity + 1) & "* (" & Coordinate(0) & ", " & Coordinate(1) & ", " & _
                    Coordinate(2) & ")"
        End If
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return CInt(Coordinate(0) Xor Coordinate(1) Xor Coordinate(2))
    End Function

    Public Shared Operator -(ByVal This As Vertex, ByVal That As Vertex)
        ' Subtraction returns the difference in Cost, not a difference in position.
        Return This.Cost - That.Cost
    End Operator

    '===============Class Methods===================
    Public Shared Function EuclideanDistance(ByVal This As Vertex, ByVal That As Vertex) As Double
        ' For example, (0,0,0) to (3,4,0) gives sqrt(9+16+0) = 5.
        Return Math.Sqrt(Math.Pow(This.Coordinate(0) - That.Coordinate(0), 2) + Math.Pow(This.Coordinate(1) - That.Coordinate(1), 2) + Math.Pow(This.Coordinate(2) - That.Coordinate(2), 2))
    End Function

End Class
