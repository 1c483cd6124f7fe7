''' <summary>
''' A cell visited by the A* search over MapManager's matrix.
''' </summary>
Public Class PathNode
    Public Property Location As Point
    ''' <summary>
    ''' The cost of the cheapest known path from the start to this cell.
    ''' </summary>
    Public Property Cost As Integer
    ''' <summary>
    ''' Cost plus the Manhattan distance left to the end.
    ''' </summary>
    Public Property Estimate As Integer
    Public Property Parent As PathNode

    Private Shared ReadOnly Neighbours As Point() = {New Point(1, 0), New Point(-1, 0), New Point(0, 1), New Point(0, -1)}

    ''' <summary>
    ''' Finds the cheapest path over the matrix, indexed (x, y), through four neighbours. A step
    ''' onto a cell costs 1 plus the cell's value, so sidewalks (0) and doors (1) are preferred.
    ''' </summary>
    ''' <returns>The cells from start to end, both included, or Nothing where none is found.</returns>
    Public Shared Function FindPath(matrix As Integer(,), start As Point, [end] As Point) As List(Of Point)
        Dim width = matrix.GetLength(0)
        Dim height = matrix.GetLength(1)
        Dim open As New List(Of PathNode)
        Dim nodes As New Dictionary(Of Point, PathNode)
        Dim closed As New HashSet(Of Point)
        Dim first As New PathNode With {.Location = start, .Cost = 0, .Estimate = Distance(start, [end])}
        open.Add(first)
        nodes.Add(start, first)

        Do While open.Count > 0
            Dim current = open(0)
            For Each node In open
                If node.Estimate < current.Estimate Then current = node
            Next
            If current.Location = [end] Then
                Dim path As New List(Of Point)
                Do While current IsNot Nothing
                    path.Insert(0, current.Location)
                    current = current.Parent
                Loop
                Return path
            End If
            open.Remove(current)
            closed.Add(current.Location)

            For Each offset In Neighbours
                Dim p As New Point(current.Location.X + offset.X, current.Location.Y + offset.Y)
                If p.X < 0 OrElse p.Y < 0 OrElse p.X >= width OrElse p.Y >= height OrElse closed.Contains(p) Then Continue For
                Dim cost = current.Cost + 1 + matrix(p.X, p.Y)
                Dim node As PathNode = Nothing
                If Not nodes.TryGetValue(p, node) Then
                    node = New PathNode With {.Location = p}
                    nodes.Add(p, node)
                    open.Add(node)
                ElseIf cost >= node.Cost Then
                    Continue For
                End If
                node.Cost = cost
                node.Estimate = cost + Distance(p, [end])
                node.Parent = current
            Next
        Loop
        Return Nothing
    End Function

    Private Shared Function Distance(a As Point, b As Point) As Integer
        Return Math.Abs(a.X - b.X) + Math.Abs(a.Y - b.Y)
    End Function
End Class
