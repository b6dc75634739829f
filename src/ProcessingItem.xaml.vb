' Runs one queued processing job on its own thread and shows the result in the owning window. The
' constructor stores the job settings and starts a worker running Invoke. The worker reads the
' file's v and f records into a graph, adds Steiner points along each triangle edge, and runs one
' of two searches between the lowest and highest vertex on the chosen axis, as many times as
' Iteration asks. It writes every step into the Console builder. Because the worker cannot touch
' the UI, every update goes through Dispatcher.Invoke: the status text, removing the item from the
' queue, adding the infographic card and opening the terminal.
Imports System.IO
Imports System.Threading
Imports System.Windows
Imports System.Windows.Media

Public Class ProcessingItem
    ''' <summary>
    ''' Job settings fixed by the constructor before the worker starts; after that the worker only
    ''' reads them.
    ''' </summary>
    Private FilePath As String
    Private AxisNumber As Integer
    Private Coefficient As Double
    Private Iteration As Integer
    Private Gamma As Double
    Private Algorithm As Integer
    ''' <summary>
    ''' Log that the worker builds over the whole run; ShowTerminal passes this same builder to a
    ''' TerminalWindow once the run ends.
    ''' </summary>
    Dim Console As Text.StringBuilder
    Dim Invoker As Thread
    ''' <summary>
    ''' Owning window; its panels and checkbox are only used from methods run through a Dispatcher.
    ''' </summary>
    Dim MainPointer As MainWindow

    ''' <summary>
    ''' Length of the last computed route, written by the searches and read by ShowInfographic. The
    ''' path search recomputes it on every call; the cycle search only does so when PrintResult is
    ''' True, so after cycle runs it holds the first iteration's length.
    ''' </summary>
    Dim Distance As Double
    ''' <summary>
    ''' Priority queue for the searches. Each search replaces it with one ordered by KeyManager
    ''' before using it.
    ''' </summary>
    Dim Heap As New SortedDictionary(Of Key, Vertex)

    ''' <summary>
    ''' Signatures for Dispatcher.Invoke, which runs the target on the UI thread and blocks the
    ''' worker until it returns.
    ''' </summary>
    Private Delegate Sub InfoGenerator(ByVal AverageElapseTime As Double, ByVal SteinerPointCount As Integer)
    Private Delegate Sub StatusSetter(ByVal Text As String)
    Private Delegate Sub Stub()

    Sub New(FilePath As String, AxisNumber As Integer, Coefficient As Double, Iteration As Integer, Gamma As Double, Algorithm As Integer, MainPointer As MainWindow)
        Me.FilePath = FilePath
        Me.AxisNumber = AxisNumber
        Me.Coefficient = Coefficient
        Me.Iteration = Iteration
        Me.Gamma = Gamma
        Me.Algorithm = Algorithm
        Me.MainPointer = MainPointer

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Console = New Text.StringBuilder("Session start at ")
        Console.AppendLine(DateTime.Now.ToLocalTime)

        ' Every field is assigned above before the thread starts, so Invoke sees the final
        ' settings; the thread runs the whole job and then triggers the UI updates itself.
        Invoker = New Thread(AddressOf Invoke)
        Invoker.Priority = ThreadPriority.AboveNormal
        Invoker.Start()
    End Sub

    Private Sub ProcessingItem_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        ItemName.Text = Path.GetFileName(FilePath)
    End Sub

    Private Sub SetStatus(Text As String)
        Status.Text = Text
    End Sub

    ''' <summary>
    ''' Runs on the UI thread through MainPointer's Dispatcher once the job is finished.
    ''' </summary>
    Private Sub RemoveFromQueue()
        MainPointer.QueueSpace.Children.Remove(Me)
    End Sub

    ''' <summary>
    ''' The checkbox is read when the job completes, not when it was queued; a Nothing value of the
    ''' nullable IsChecked counts as unchecked.
    ''' </summary>
    Private Sub ShowTerminal()
        If MainPointer.ShowTerminalWindow.IsChecked Then
            Dim TerminalWindow As New TerminalWindow(Console)
            TerminalWindow.Title = Path.GetFileName(FilePath) & " - Terminal"
            TerminalWindow.Show()
        End If
    End Sub

    ''' <summary>
    ''' Builds the result card from the averaged time, the Steiner count, the Distance left by the
    ''' last search and Gamma. It colours the bar by axis (any axis other than 0 to 2 keeps the
    ''' default colours), then scrolls to the card and lets the window re-lay the cards.
    ''' </summary>
    Private Sub ShowInfographic(AverageElapseTime As Double, SteinerPointCount As Integer)
        Dim Infographics As New Infographic(AverageElapseTime, SteinerPointCount, Distance, Gamma)

        Select Case AxisNumber
            Case 0
                Infographics.Bar.Fill = Brushes.Gold
                Infographics.Bar.Stroke = Brushes.OrangeRed
                Exit Select
            Case 1
                Infographics.Bar.Fill = Brushes.DeepSkyBlue
                Infographics.Bar.Stroke = Brushes.DodgerBlue
                Exit Select
            Case 2
                Infographics.Bar.Fill = Brushes.DeepPink
                Infographics.Bar.Stroke = Brushes.Crimson
                Exit Select
        End Select

        MainPointer.InfoSpace.Children.Add(Infographics)

        MainPointer.InfoView.ScrollToRightEnd()
        MainPointer.AdjustInfographics()
    End Sub

    ''' <summary>
    ''' Worker body. Reading the file twice means faces can refer to any vertex no matter where the
    ''' face records sit in the file.
    ''' </summary>
    Sub Invoke()
        Console.Append("File: ")
        Console.AppendLine(FilePath)
        Console.Append("Axis: ")
        Select Case AxisNumber
            Case 0
                Console.AppendLine("X")
            Case 1
                Console.AppendLine("Y")
            Case 2
                Console.AppendLine("Z")
        End Select
        Console.Append("Normalization coefficient: ")
        Console.AppendLine(Coefficient)

        Console.Append("Number of iteration: ")
        Console.AppendLine(Iteration)

        Console.Append("Gamma constant: ")
        Console.AppendLine(Gamma)

        ' A vertex's position in Graph equals its Identity, because each vertex is created with
        ' Graph.Count as its identity right before being added. The VertexHash lookup in the face
        ' pass depends on this.
        Dim Graph As New List(Of Vertex)(capacity:=1000)
        ' The extremes along the chosen axis become the search endpoints. The comparisons are
        ' strict, so on a tie the earliest vertex wins: Z values 0.5, 2, 2 make the second vertex
        ' MaxVertex. With no v records both stay Nothing and the search fails at Source.Cost.
        Dim MaxKey As Double = Double.MinValue
        Dim MinKey As Double = Double.MaxValue
        Dim MaxVertex As Vertex = Nothing
        Dim MinVertex As Vertex = Nothing
        Dim SteinerPointCount As Integer = 0

        ' The call is synchronous, so the worker waits until the label has changed.
        Status.Dispatcher.Invoke(New StatusSetter(AddressOf SetStatus), "Loading data from file..")
        Dim FileReader As PolyhedronReader
        Dim tag As String
        Dim value As Object

        FileReader = New PolyhedronReader(FilePath)
        Do While (FileReader.ReadLine(tag, value))
            If (tag.Equals("v")) Then
                Dim Coordinates() As Double = value
                ' Coordinates are scaled by Coefficient first, so Gamma spacing and all logged
                ' distances are in scaled units.
                Dim VertexPointer As New Vertex(Graph.Count, Coordinates(0) * Coefficient, Coordinates(1) * Coefficient, Coordinates(2) * Coefficient)
                VertexPointer.IsOriginal = True
                Graph.Add(VertexPointer)
                If MaxKey < VertexPointer.Coordinate(AxisNumber) Then
                    MaxKey = VertexPointer.Coordinate(AxisNumber)
                    MaxVertex = VertexPointer
                End If
                If MinKey > VertexPointer.Coordinate(AxisNumber) Then
                    MinKey = VertexPointer.Coordinate(AxisNumber)
                    MinVertex = VertexPointer
                End If
            End If
        Loop

        FileReader.Close()

        Status.Dispatcher.Invoke(New StatusSetter(AddressOf SetStatus), "Composing data..")
        ' Maps a Steiner point to the identity of the stored vertex that equals it, so a point
        ' rebuilt when a later face repeats an edge can be matched to the existing one.
        Dim VertexHash As New Dictionary(Of Vertex, Integer)
        FileReader = New PolyhedronReader(FilePath)

        Do While (FileReader.ReadLine(tag, value))

            If (tag.Equals("f")) Then
                Dim RawFace() As Integer = value
                ' Only triangles are handled; any other face size ends the whole program through
                ' End.
                If RawFace.Length <> 3 Then
                    MessageBox.Show("Found a face which compose more than 3 vertices.", "Exception", MessageBoxButton.OK, MessageBoxImage.Error)
                    End
                End If
                ' Steiner(i) holds edge i, which runs from face corner i to corner (i+1) Mod 3.
                ' The corners sit at index 0 and n+1, with the new points between them.
                Dim Steiner As New List(Of Vertex())(capacity:=2)
                For i = 0 To 2
                    Dim j As Integer = (i + 1) Mod 3
                    ' Face indices in the file are 1-based, hence the "- 1". Example: an edge of
                    ' length 2.5 with Gamma 1 gives 2.5 / 1 = 2.5, Ceiling 3, so n = 2 interior
                    ' points and no step longer than Gamma. An edge of length 0 gives n = -1,
                    ' which the next check rejects.
                    Dim n As Integer = Math.Ceiling(Vertex.EuclideanDistance(Graph(RawFace(i) - 1), Graph(RawFace(j) - 1)) / Gamma) - 1
                    If n < 0 Then
                        MessageBox.Show("Ganerated an invalid Steiner point.", "Exception", MessageBoxButton.OK, MessageBoxImage.Error)
                        End
                    End If
                    Dim Points(n + 1) As Vertex
                    Steiner.Add(Points)
                    Points(0) = Graph(RawFace(i) - 1)
                    Points(n + 1) = Graph(RawFace(j) - 1)
                    ' Points are spaced evenly at k/(n+1) along the edge. Example: from (0,0,0) to
                    ' (3,0,0) with Gamma 1, n is 2 and the points land at x = 1 and x = 2.
                    For k = 1 To n
                        Points(k) = New Vertex(Graph.Count, Graph(RawFace(i) - 1).Coordinate(0) + k * (Graph(RawFace(j) - 1).Coordinate(0) - Graph(RawFace(i) - 1).Coordinate(0)) / (n + 1), Graph(RawFace(i) - 1).Coordinate(1) + k * (Graph(RawFace(j) - 1).Coordinate(1) - Graph(RawFace(i) - 1).Coordinate(1)) / (n + 1), Graph(RawFace(i) - 1).Coordinate(2) + k * (Graph(RawFace(j) - 1).Coordinate(2) - Graph(RawFace(i) - 1).Coordinate(2)) / (n + 1))
                        ' When VertexHash already holds an equal vertex, the stored one is reused
                        ' and SteinerPointCount is left unchanged, because the decrement cancels the
                        ' increment below.
                        If VertexHash.ContainsKey(Points(k)) Then
                            Points(k) = Graph(VertexHash(Points(k)))
                            SteinerPointCount -= 1
                        Else
                            VertexHash.Add(Points(k), Points(k).Identity)
                            Graph.Add(Points(k))
                        End If
                        SteinerPointCount += 1
                    Next

                    ' Links each consecutive pair in the chain both ways. Each corner is therefore
                    ' joined to the nearest Steiner point on the edge, or directly to the other
                    ' corner when n is 0.
                    For k = 0 To n
                        Points(k).AddNeighborSet(Points(k + 1))
                        Points(k + 1).AddNeighborSet(Points(k))
                    Next

                Next

                ' Inside the face, each interior point of edge i is joined both ways to the corner
                ' opposite that edge, Steiner((i+2) Mod 3)(0). It is joined one way to every
                ' interior point of the other two edges; since the outer loop visits every ordered
                ' pair of edges, those links end up in both directions.
                For i = 0 To 2
                    For j = 1 To Steiner(i).Length - 2
                        Steiner(i)(j).AddNeighborSet(Steiner((i + 2) Mod 3)(0))
                        Steiner((i + 2) Mod 3)(0).AddNeighborSet(Steiner(i)(j))
                        For k = 1 To 2
                            For m = 1 To Steiner((i + k) Mod 3).Length - 2
                                Steiner(i)(j).AddNeighborSet(Steiner((i + k) Mod 3)(m))
                            Next
                        Next
                    Next
                Next
            End If
        Loop
        FileReader.Close()

        Dim VertexPairDistance As Double = 0
        Dim VertexPairCount As Integer = 0
        ' Steiner points are appended last, so the first Graph.Count - SteinerPointCount
        ' entries are the originals. With no neighbors at all, the average below is 0 / 0, which
        ' gives NaN.
        For i = 0 To Graph.Count - SteinerPointCount - 1
            ' Sums the edge lengths seen from each original vertex, so an edge between two
            ' originals is counted once from each end.
            For j = 0 To Graph(i).Neighbors.Count - 1
                VertexPairDistance = VertexPairDistance + Vertex.EuclideanDistance(Graph(i), Graph(i).Neighbors(j))
            Next
            VertexPairCount = VertexPairCount + Graph(i).Neighbors.Count
        Next

        Console.Append("Average vertex paris distance: ")
        Console.AppendLine(VertexPairDistance / VertexPairCount)

        Console.Append("Total number of Steiner points: ")
        Console.AppendLine(SteinerPointCount)

        Console.Append("Total number of vertices: ")
        Console.AppendLine(Graph.Count)
        Console.AppendLine()

        Status.Dispatcher.Invoke(New StatusSetter(AddressOf SetStatus), "Calculating..")

        Dim AverageElapseTime As Double = 0

        ' Algorithm 1 runs the path search and 2 the cycle search; any other value runs nothing
        ' and leaves the time at 0. Only this first run prints its route to the log.
        Select Case Algorithm
            Case Is = 1
                AverageElapseTime = FindApproximateShortestPath(Graph, MinVertex, MaxVertex, True)
            Case Is = 2
                AverageElapseTime = FindApproximateShortestCycle(Graph, MinVertex, MaxVertex, True)
            Case Else
        End Select

        ' The first run's time is logged here because the loop below starts at 2; the per-run
        ' listing only appears when there is more than one iteration.
        If Iteration > 1 Then
            Console.AppendLine()
            Console.AppendLine("Iteration 1 : " & AverageElapseTime & " ms")
        End If

        For i = 2 To Iteration
            Console.Append("Iteration " & i & ": ")

            Select Case Algorithm
                Case Is = 1
                    Dim RuntimeAsMilliseconds As Double = FindApproximateShortestPath(Graph, MinVertex, MaxVertex, False)

                    Console.AppendLine(RuntimeAsMilliseconds & " ms")
                    AverageElapseTime += RuntimeAsMilliseconds

                Case Is = 2
                    Dim RuntimeAsMilliseconds As Double = FindApproximateShortestCycle(Graph, MinVertex, MaxVertex, False)

                    Console.AppendLine(RuntimeAsMilliseconds & " ms")
                    AverageElapseTime += RuntimeAsMilliseconds

                Case Else
            End Select
        Next

        ' Average over all runs: Iteration 3 with 4, 5 and 6 ms gives 15 / 3 = 5 ms. The first run
        ' always happens, so with Iteration 0 its time is divided by zero.
        AverageElapseTime /= Iteration

        Console.AppendLine()

        Console.AppendLine("Average elapse time: " & AverageElapseTime & " ms")
        Console.AppendLine("Completed.")

        ' Each call runs on the UI thread while the worker waits, so the log is already complete
        ' when ShowTerminal hands it over.
        MainPointer.Dispatcher.Invoke(New Stub(AddressOf RemoveFromQueue))
        MainPointer.Dispatcher.Invoke(New InfoGenerator(AddressOf ShowInfographic), AverageElapseTime, SteinerPointCount)

        Dispatcher.Invoke(New Stub(AddressOf ShowTerminal))

        Me.Finalize()
    End Sub

    ''' <summary>
    ''' Dijkstra-style search from Source that stops once Destination leaves the queue, then follows
    ''' Predecessor links back to build the route and its length in Distance. The returned
    ''' milliseconds cover only the search, because TimeEnd is taken before the route is built and
    ''' printed.
    ''' </summary>
    Private Function FindApproximateShortestPath(Graph As IEnumerable(Of Vertex), Source As Vertex, Destination As Vertex, ByVal PrintResult As Boolean) As Double
        Dim TimeStart As DateTime = DateTime.Now

        Source.Cost = 0
        ' The loop treats the first entry as the cheapest, so KeyManager must order keys by their
        ' cost.
        Heap = New SortedDictionary(Of Key, Vertex)(New KeyManager)
        Heap.Add(New Key(Source.Identity, 0), Source)

        ' Every other vertex is queued at Double.MaxValue. This lets any queue entry be found
        ' later by rebuilding its key from the vertex's current Cost.
        For i = 0 To Graph.Count - 1
            If Graph(i).Identity <> Source.Identity Then
                Graph(i).Cost = Double.MaxValue
                Heap.Add(New Key(Graph(i).Identity, Double.MaxValue), Graph(i))
            End If
        Next

        While Heap.Count <> 0
            Dim PairedVertex As KeyValuePair(Of Key, Vertex) = Heap.First
            Heap.Remove(PairedVertex.Key)

            ' Once Destination is dequeued its cost cannot drop any more; vertices still queued
            ' may keep costs that are not final.
            If PairedVertex.Value = Destination Then
                Exit While
            End If

            Dim NextNeighbor As LinkedListNode(Of Vertex) = PairedVertex.Value.Neighbors.First
            ' Neighbors is walked node by node with a counter over Count, so the list must not
            ' change during this loop.
            For NeighborNumber = 1 To PairedVertex.Value.Neighbors.Count
                Dim SolutionCost As Double = PairedVertex.Value.Cost + Vertex.EuclideanDistance(PairedVertex.Value, NextNeighbor.Value)
                ' The old entry has to be removed with the neighbor's old Cost before that Cost
                ' changes, or it could never be found again. SortedDictionary.Remove just returns
                ' False if the key is already gone.
                If SolutionCost < NextNeighbor.Value.Cost Then
                    Heap.Remove(New Key(NextNeighbor.Value.Identity, NextNeighbor.Value.Cost))
                    NextNeighbor.Value.Cost = SolutionCost
                    NextNeighbor.Value.Predecessor = PairedVertex.Value
                    Heap.Add(New Key(NextNeighbor.Value.Identity, SolutionCost), NextNeighbor.Value)
                End If
                NextNeighbor = NextNeighbor.Next
            Next
        End While

        Dim TimeEnd As DateTime = DateTime.Now

        Distance = 0

        Dim ShortestPathByVertexSchema As New LinkedList(Of Vertex)
        Dim PathConstructor As Vertex = Destination
        ' The walk stops at the first vertex without a predecessor, which is Source when
        ' Destination was reached. Adding each vertex to the front leaves the list in
        ' Source-to-Destination order.
        Do While (PathConstructor.Predecessor IsNot Nothing)
            ShortestPathByVertexSchema.AddFirst(PathConstructor)
            Distance = Distance + Vertex.EuclideanDistance(PathConstructor, PathConstructor.Predecessor)
            PathConstructor = PathConstructor.Predecessor
        Loop
        ShortestPathByVertexSchema.AddFirst(PathConstructor)

        If PrintResult = True Then
            Console.AppendLine("Shortest path from " & Source.ToString & " to " & Destination.ToString)
            Dim NextVertex As LinkedListNode(Of Vertex) = ShortestPathByVertexSchema.First
            While NextVertex IsNot Nothing
                Console.AppendLine("  " & NextVertex.Value.ToString)
                NextVertex = NextVertex.Next
            End While

            Console.AppendLine("Total length of shortest path: " & Distance)

            ' A length of 0 arises when Destination has no predecessor, for example when it equals
            ' Source or was never reached. The log then lists every vertex left without a
            ' predecessor.
            If Distance = 0 Then
                MessageBox.Show("Distance = 0", "Wrong Input Manner", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                For i = 0 To Graph.Count - 1
                    If Graph(i).Predecessor Is Nothing Then
                        Console.AppendLine("  " & Graph(i).ToString)
                    End If
                Next
                Console.AppendLine()
            End If
        End If
        Return (TimeEnd - TimeStart).TotalMilliseconds
    End Function

    ''' <summary>
    ''' First searches from Source to Destination as the path search does. It then marks that
    ''' route's interior vertices deprecated and searches from Destination back to Source, so the
    ''' return half avoids them and the two halves form a cycle. The timing covers both searches and
    ''' the marking step.
    ''' </summary>
    Private Function FindApproximateShortestCycle(Graph As IEnumerable(Of Vertex), Source As Vertex, Destination As Vertex, ByVal PrintResult As Boolean) As Double
        Dim TimeStart As DateTime = DateTime.Now

        Source.Cost = 0
        Heap = New SortedDictionary(Of Key, Vertex)(New KeyManager)
        Heap.Add(New Key(Source.Identity, 0), Source)

        For i = 0 To Graph.Count - 1
            If Graph(i).Identity <> Source.Identity Then
                Graph(i).Cost = Double.MaxValue
                Heap.Add(New Key(Graph(i).Identity, Double.MaxValue), Graph(i))
            End If
        Next

        While Heap.Count <> 0
            Dim PairedVertex As KeyValuePair(Of Key, Vertex) = Heap.First
            Heap.Remove(PairedVertex.Key)

            If PairedVertex.Value = Destination Then
                Exit While
            End If

            Dim NextNeighbor As LinkedListNode(Of Vertex) = PairedVertex.Value.Neighbors.First
            For NeighborNumber = 1 To PairedVertex.Value.Neighbors.Count
                Dim SolutionCost As Double = PairedVertex.Value.Cost + Vertex.EuclideanDistance(PairedVertex.Value, NextNeighbor.Value)
                If SolutionCost < NextNeighbor.Value.Cost Then
                    Heap.Remove(New Key(NextNeighbor.Value.Identity, NextNeighbor.Value.Cost))
                    NextNeighbor.Value.Cost = SolutionCost
                    NextNeighbor.Value.Predecessor = PairedVertex.Value
                    Heap.Add(New Key(NextNeighbor.Value.Identity, SolutionCost), NextNeighbor.Value)
                End If
                NextNeighbor = NextNeighbor.Next
            Next
        End While

        ' Collects the first half; adding to the front while following predecessors leaves it in
        ' Source-to-Destination order.
        Dim VertexList As New LinkedList(Of Vertex)
        VertexList.AddFirst(Destination)
        Dim PathConstructor As Vertex = Destination.Predecessor

        Do While (PathConstructor IsNot Nothing) AndAlso (PathConstructor <> Source)
            VertexList.AddFirst(PathConstructor)
            ' IsDeprecated is set on the shared vertices and never cleared in this file, so later
            ' iterations in Invoke run on vertices already marked.
            PathConstructor.IsDeprecated = True

            Dim NextNeighbor As LinkedListNode(Of Vertex) = PathConstructor.Neighbors.First
            While NextNeighbor IsNot Nothing
                NextNeighbor.Value.Neighbors.Remove(NextNeighbor.Value)
                NextNeighbor = NextNeighbor.Next
            End While

            PathConstructor = PathConstructor.Predecessor
        Loop
        VertexList.AddFirst(Source)

        ' Predecessor is reset on every vertex so that the return chain cannot pick up links left
        ' by the first half.
        Destination.Cost = 0
        Destination.Predecessor = Nothing
        Heap.Clear()
        Heap.Add(New Key(Destination.Identity, 0), Destination)

        For i = 0 To Graph.Count - 1
            If Graph(i).Identity <> Destination.Identity Then
                Graph(i).Cost = Double.MaxValue
                Graph(i).Predecessor = Nothing
                Heap.Add(New Key(Graph(i).Identity, Double.MaxValue), Graph(i))
            End If
        Next

        While Heap.Count <> 0
            Dim PairedVertex As KeyValuePair(Of Key, Vertex) = Heap.First
            Heap.Remove(PairedVertex.Key)

            ' A deprecated vertex can still get a cost as someone's neighbor, but it is skipped
            ' when dequeued and never expanded, so no route that reaches Source passes through it.
            If PairedVertex.Value.IsDeprecated = True Then
                Continue While
            End If

            If PairedVertex.Value = Source Then
                Exit While
            End If

            Dim NextNeighbor As LinkedListNode(Of Vertex) = PairedVertex.Value.Neighbors.First
            For NeighborNumber = 1 To PairedVertex.Value.Neighbors.Count
                Dim SolutionCost As Double = PairedVertex.Value.Cost + Vertex.EuclideanDistance(PairedVertex.Value, NextNeighbor.Value)
                If SolutionCost < NextNeighbor.Value.Cost Then
                    Heap.Remove(New Key(NextNeighbor.Value.Identity, NextNeighbor.Value.Cost))
                    NextNeighbor.Value.Cost = SolutionCost
                    NextNeighbor.Value.Predecessor = PairedVertex.Value
                    Heap.Add(New Key(NextNeighbor.Value.Identity, SolutionCost), NextNeighbor.Value)
                End If
                NextNeighbor = NextNeighbor.Next
            Next
        End While

        Dim TimeEnd As DateTime = DateTime.Now

        ' Walking from Source to the vertex with no predecessor and adding each to the front gives
        ' Destination first and Source last. Destination is added after the loop because the walk
        ' stops before it. If Source was never reached, its Predecessor is Nothing and the list
        ' holds only Destination.
        Dim ShortestCycleDecomposedByVertexSchema As New LinkedList(Of Vertex)
        Dim ReturnPathConstructor As Vertex = Source
        Do While ReturnPathConstructor.Predecessor IsNot Nothing
            ShortestCycleDecomposedByVertexSchema.AddFirst(ReturnPathConstructor)
            ReturnPathConstructor = ReturnPathConstructor.Predecessor
        Loop
        ShortestCycleDecomposedByVertexSchema.AddFirst(Destination)

        If PrintResult = True Then
            Distance = 0
            Console.AppendLine("Shortest cycle from " & Source.ToString & " to " & Destination.ToString)

            Console.AppendLine("  " & Source.ToString)

            ' Source is printed just above, so both walks start at the second node and add the
            ' step back to the previous node. The second walk skips Destination, which already
            ' ended the first half.
            Dim NextVertex As LinkedListNode(Of Vertex) = VertexList.First.Next

            While NextVertex IsNot Nothing
                Console.AppendLine("  " & NextVertex.Value.ToString)
                Distance = Distance + Vertex.EuclideanDistance(NextVertex.Value, NextVertex.Previous.Value)
                NextVertex = NextVertex.Next
            End While

            NextVertex = ShortestCycleDecomposedByVertexSchema.First.Next

            While NextVertex IsNot Nothing
                Console.AppendLine("  " & NextVertex.Value.ToString)
                Distance = Distance + Vertex.EuclideanDistance(NextVertex.Value, NextVertex.Previous.Value)
                NextVertex = NextVertex.Next
            End While
            Console.AppendLine("Total length of shortest cycle: " & Distance)
        End If

        Return (TimeEnd - TimeStart).TotalMilliseconds
    End Function
End Class
