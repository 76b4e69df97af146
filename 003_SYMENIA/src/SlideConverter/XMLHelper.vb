' Edits the slide XML document held in ImportSlideFile.MyXML in place. Each routine locates a node
' with an XPath through SelectSingleNode or SelectNodes, then reaches into it by child position or
' child name to overwrite InnerText or attribute values, clone a child, or rebuild a point list.
' Positions are fixed by the caller, so the document must already have the expected shape. Most
' routines do nothing when the path matches nothing, but an out-of-range child position generally
' ends in an exception, because XmlNodeList.Item returns Nothing for it. The polygon routines walk
' child n down to its first Region_Polygons, first Polygon and first Points element; the edge
' routines write endpoints and a side label that SetInnerFlag may later adjust.
#Region "Imports"
Imports System.IO
Imports PlxDotNETAPI
Imports System.Xml
#End Region

Namespace SlideConverter
Public Module XMLHelper

    ''' <summary>
    ''' Skips values that are Nothing or empty, paths with no match and nodes without children. The
    ''' first child of an element holding plain text is its text node, so the write replaces that
    ''' text or, with append, extends it. For example, existing text 12 with nodeValue 5 and append
    ''' set becomes 125.
    ''' </summary>
    Public Sub ChangeElementNode(ByVal nodePath As String, ByVal nodeValue As String, Optional ByVal append As Boolean = False)
        'parses the xml file for the given nodepath and sets the InnerText of the first child-node to which the new value is given to
        If Not (nodeValue Is Nothing Or nodeValue = "") Then
            Dim aNode As XmlNode = ImportSlideFile.MyXML.SelectSingleNode(nodePath)
            If Not aNode Is Nothing Then
                If aNode.ChildNodes.Count > 0 Then
                    If append Then aNode.ChildNodes.Item(0).InnerText = aNode.ChildNodes.Item(0).InnerText & nodeValue Else aNode.ChildNodes.Item(0).InnerText = nodeValue
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Child n must exist and must itself have a child, because XmlNodeList.Item returns Nothing
    ''' past the end and the member access that follows then fails.
    ''' </summary>
    Public Sub ChangeElementNodeChildN(ByVal nodePath As String, ByVal nodeValue As String, ByVal n As Integer)
        'parses the xml file for the given nodepath and sets the InnerText of the first child-node of the n-th child-node to the new value
        Dim aNode As XmlNode = ImportSlideFile.MyXML.SelectSingleNode(nodePath)
        If Not aNode Is Nothing Then aNode.ChildNodes.Item(n).ChildNodes.Item(0).InnerText = nodeValue
    End Sub
    ''' <summary>
    ''' Setting InnerText on child n itself replaces all of that child's content, nested elements
    ''' included, with a single text value.
    ''' </summary>
    Public Sub ChangeElementNodeChildN0(ByVal nodePath As String, ByVal nodeValue As String, ByVal n As Integer)
        Dim aNode As XmlNode = ImportSlideFile.MyXML.SelectSingleNode(nodePath)
        If Not aNode Is Nothing Then aNode.ChildNodes.Item(n).InnerText = nodeValue
    End Sub
    ''' <summary>
    ''' Every grandchild under child n whose Name equals localNodeName is set, not only the first.
    ''' Names are compared exactly, including any prefix.
    ''' </summary>
    Public Sub ChangeElementNodeChildOfChildN(ByVal nodePath As String, ByVal n As Integer, ByVal localNodeName As String, ByVal localNodeValue As String)
        'parses the xml file for the given nodepath and registers the 2nd child-level-node. Then searches for the given localnode and set its InnerText to the new value
        Dim aNode As XmlNode = ImportSlideFile.MyXML.SelectSingleNode(nodePath)
        If Not aNode Is Nothing Then
            For i As Integer = 0 To aNode.ChildNodes.Item(n).ChildNodes.Count - 1
                If aNode.ChildNodes.Item(n).ChildNodes.Item(i).Name = localNodeName Then
                    aNode.ChildNodes.Item(n).ChildNodes.Item(i).InnerText = localNodeValue
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' The dictionary keys are attribute positions, not names. For each k, the k-th key and the
    ''' k-th value are found by walking Keys and Values, which enumerate in the same order; for
    ''' example, {0: A, 2: B} sets attribute 0 to A and attribute 2 to B. There is no null check, so
    ''' the path must match a node that has those attribute positions.
    ''' </summary>
    Public Sub ChangeElementAttributes(ByVal nodePath As String, ByVal keyVals As Dictionary(Of Integer, String))
        For k As Integer = 0 To keyVals.Count - 1
            'get the keyvalue pair to this number
            Dim key As Integer = Nothing
            Dim val As String = ""
            Dim counter As Integer = -1
            For Each myKey As Integer In keyVals.Keys
                counter += 1
                If counter = k Then key = myKey : Exit For
            Next
            counter = -1
            For Each myVal As String In keyVals.Values
                counter += 1
                If counter = k Then val = myVal : Exit For
            Next
            'change the Xml with keyvalue k
            ImportSlideFile.MyXML.SelectSingleNode(nodePath).Attributes.Item(key).Value = val
        Next
    End Sub
    ''' <summary>
    ''' Walks child n to its first Region_Polygons child, that element's first Polygon child and
    ''' that polygon's first Points child, then leaves every loop through arg. nVertex is rewritten
    ''' to the point count only if it comes before Points, because the scan exits once Points is
    ''' handled. ys needs at least as many entries as xs.
    ''' </summary>
    Public Sub ChangePolygonElementValues(ByVal nodePath As String, ByVal n As Integer, ByVal xs() As String, ByVal ys() As String)
        Dim aNode As XmlNode = ImportSlideFile.MyXML.SelectSingleNode(nodePath)
        If Not aNode Is Nothing Then
            Dim arg As Boolean = False
            For i As Integer = 0 To aNode.ChildNodes.Item(n).ChildNodes.Count - 1
                If aNode.ChildNodes.Item(n).ChildNodes.Item(i).Name = "Region_Polygons" Then
                    For j As Integer = 0 To aNode.ChildNodes.Item(n).ChildNodes.Item(i).ChildNodes.Count - 1
                        If aNode.ChildNodes.Item(n).ChildNodes.Item(i).ChildNodes.Item(j).Name = "Polygon" Then
                            Dim n0 As XmlNode = aNode.ChildNodes.Item(n).ChildNodes.Item(i).ChildNodes.Item(j)
                            For k As Integer = 0 To n0.ChildNodes.Count - 1
                                If n0.ChildNodes.Item(k).Name = "nVertex" Then n0.ChildNodes.Item(k).InnerText = xs.Length.ToString
                                If n0.ChildNodes.Item(k).Name = "Points" Then
                                    'set the number of Points to xs.Lenght
                                    RebuildChilds(n0.ChildNodes.Item(k), xs.Length)
                                    Dim n1 As XmlNode = n0.ChildNodes.Item(k)
                                    ' After the rebuild there are exactly xs.Length point
                                    ' elements, each a copy of the old first point. For each
                                    ' point, child 0 takes x, child 1 takes y and child 3 takes a
                                    ' fresh value from Geometry.GetIndex, while child 2 keeps what
                                    ' the template held.
                                    For l As Integer = 0 To xs.Length - 1
                                        n1.ChildNodes.Item(l).ChildNodes.Item(0).InnerText = xs(l)
                                        n1.ChildNodes.Item(l).ChildNodes.Item(1).InnerText = ys(l)
                                        n1.ChildNodes.Item(l).ChildNodes.Item(3).InnerText = Geometry.GetIndex()
                                    Next
                                    arg = True
                                    Exit For
                                End If
                            Next
                        End If
                        If arg Then Exit For
                    Next
                End If
                If arg Then Exit For
            Next
        End If
    End Sub
    ''' <summary>
    ''' Keeps the current first child as a template, removes every child, then appends n deep copies
    ''' made with XmlNode.Clone. The node must have at least one child to start with, and n of 0
    ''' leaves it empty. Example: a Points node with 3 points and n of 5 ends with 5 copies of its
    ''' former first point.
    ''' </summary>
    Private Sub RebuildChilds(ByRef node As XmlElement, ByVal n As Integer)
        Dim n0 As XmlNode = node.ChildNodes.Item(0)
        While node.ChildNodes.Count > 0
            node.RemoveChild(node.ChildNodes(0))
        End While
        For i As Integer = 0 To n - 1
            node.AppendChild(n0.Clone())
        Next
    End Sub
    ''' <summary>
    ''' Fixed three-point form of the routine above. It writes into point elements 0 to 2 of the
    ''' existing Points list without rebuilding it or touching nVertex, so Points must already hold
    ''' at least three points whose children 0, 1 and 3 exist.
    ''' </summary>
    Public Sub ChangePolygonElementValues(ByVal nodePath As String, ByVal n As Integer, ByVal x1 As String, ByVal y1 As String, ByVal x2 As String, ByVal y2 As String, ByVal x3 As String, ByVal y3 As String)
        Dim aNode As XmlNode = ImportSlideFile.MyXML.SelectSingleNode(nodePath)
        If Not aNode Is Nothing Then
            Dim arg As Boolean = False
            For i As Integer = 0 To aNode.ChildNodes.Item(n).ChildNodes.Count - 1
                If aNode.ChildNodes.Item(n).ChildNodes.Item(i).Name = "Region_Polygons" Then
                    For j As Integer = 0 To aNode.ChildNodes.Item(n).ChildNodes.Item(i).ChildNodes.Count - 1
                        If aNode.ChildNodes.Item(n).ChildNodes.Item(i).ChildNodes.Item(j).Name = "Polygon" Then
                            Dim n0 As XmlNode = aNode.ChildNodes.Item(n).ChildNodes.Item(i).ChildNodes.Item(j)
                            For k As Integer = 0 To n0.ChildNodes.Count - 1
                                If n0.ChildNodes.Item(k).Name = "Points" Then
                                    Dim n1 As XmlNode = n0.ChildNodes.Item(k)
                                    n1.ChildNodes.Item(0).ChildNodes.Item(0).InnerText = x1
                                    n1.ChildNodes.Item(0).ChildNodes.Item(1).InnerText = y1
                                    n1.ChildNodes.Item(0).ChildNodes.Item(3).InnerText = Geometry.GetIndex()
                                    n1.ChildNodes.Item(1).ChildNodes.Item(0).InnerText = x2
                                    n1.ChildNodes.Item(1).ChildNodes.Item(1).InnerText = y2
                                    n1.ChildNodes.Item(1).ChildNodes.Item(3).InnerText = Geometry.GetIndex()
                                    n1.ChildNodes.Item(2).ChildNodes.Item(0).InnerText = x3
                                    n1.ChildNodes.Item(2).ChildNodes.Item(1).InnerText = y3
                                    n1.ChildNodes.Item(2).ChildNodes.Item(3).InnerText = Geometry.GetIndex()
                                    arg = True
                                    Exit For
                                End If
                            Next
                        End If
                        If arg Then Exit For
                    Next
                End If
                If arg Then Exit For
            Next
        End If
    End Sub
    ''' <summary>
    ''' Keys here are attribute names looked up with ItemOf. A name the node lacks gives Nothing,
    ''' and the assignment then fails. Pairs are matched by position in Keys and Values, as in
    ''' ChangeElementAttributes.
    ''' </summary>
    Private Sub ChangeElementNodeAttributes(ByRef root As XmlNode, ByVal keyVals As Dictionary(Of String, String))
        For k As Integer = 0 To keyVals.Count - 1
            'get the keyvalue pair to this number
            Dim key As String = ""
            Dim val As String = ""
            Dim counter As Integer = -1
            For Each myKey As String In keyVals.Keys
                counter += 1
                If counter = k Then key = myKey : Exit For
            Next
            counter = -1
            For Each myVal As String In keyVals.Values
                counter += 1
                If counter = k Then val = myVal : Exit For
            Next
            'change the Xml with keyvalue k
            root.Attributes.ItemOf(key).Value = val
        Next
    End Sub
    ''' <summary>
    ''' Deep-copies child n only when its Name equals childNameToColon, optionally overrides
    ''' attributes on the copy, and appends the copy as the last child of the matched node. The
    ''' original child and its position are left untouched.
    ''' </summary>
    Public Sub CloneXmlChildNode(ByVal nodePath As String, ByVal n As Integer, ByVal childNameToColon As String, Optional ByVal keyVals As Dictionary(Of String, String) = Nothing)
        Dim aNode As XmlNode = ImportSlideFile.MyXML.SelectSingleNode(nodePath)
        If Not aNode Is Nothing AndAlso aNode.ChildNodes.Item(n).Name = childNameToColon Then
            Dim cNode As XmlNode = aNode.ChildNodes.Item(n).CloneNode(True)
            If Not keyVals Is Nothing Then ChangeElementNodeAttributes(cNode, keyVals)
            aNode.AppendChild(cNode)
        End If
    End Sub
    ''' <summary>
    ''' Same as the previous overload, except that keyVals2 is also applied to every Polygon child
    ''' of every Region_Polygons child of the copy. keyVals2 must not be Nothing whenever the copy
    ''' contains a Polygon, because unlike keyVals it is not checked.
    ''' </summary>
    Public Sub CloneXmlChildNode(ByVal nodePath As String, ByVal n As Integer, ByVal childNameToColon As String, ByVal keyVals As Dictionary(Of String, String), ByVal keyVals2 As Dictionary(Of String, String))
        Dim aNode As XmlNode = ImportSlideFile.MyXML.SelectSingleNode(nodePath)
        If Not aNode Is Nothing AndAlso aNode.ChildNodes.Item(n).Name = childNameToColon Then
            Dim cNode As XmlNode = aNode.ChildNodes.Item(n).CloneNode(True)
            If Not keyVals Is Nothing Then ChangeElementNodeAttributes(cNode, keyVals)

            For i As Integer = 0 To cNode.ChildNodes.Count - 1
                If cNode.ChildNodes.Item(i).Name = "Region_Polygons" Then
                    Dim cNode2 As XmlNode = cNode.ChildNodes.Item(i)
                    For m As Integer = 0 To cNode2.ChildNodes.Count - 1
                        If cNode2.ChildNodes.Item(m).Name = "Polygon" Then
                            Dim cNode3 As XmlNode = cNode2.ChildNodes.Item(m)
                            ChangeElementNodeAttributes(cNode3, keyVals2)
                        End If
                    Next
                End If
            Next

            aNode.AppendChild(cNode)
        End If
    End Sub

    Public Sub ChangeSoilBlocks(ByVal childNumber As Integer, ByVal nodePath As String, ByVal soiletypename As String, ByVal soilname As String, ByVal fillcolor As String, ByVal Cohesion As String, ByVal FrictionAngle As String, ByVal UnitWeight As String)
        ' Takes the zero-based childNumber-th node among all nodes matching the path and sets its
        ' first attribute to a value from Geometry.GetIndex. There is no null check, so that node
        ' and attribute must exist.
        ImportSlideFile.MyXML.SelectNodes(nodePath).Item(childNumber).Attributes(0).Value = Geometry.GetIndex()
    End Sub
    ''' <summary>
    ''' Writes the two endpoints into children 0 and 1 of edge n, marks child 2 true and sets child
    ''' 4 to a side label. The vertical test compares the x strings as text, while the ordering
    ''' tests use Val on leading digits. Examples: x 5, 5 with y 0, 3 gives RightSide; x 0, 10 gives
    ''' Lower; x 10, 0 gives Upper. x values 5 and 5.0 differ as text, so they take the horizontal
    ''' branch, and because their Val values are equal they give Upper.
    ''' </summary>
    Public Sub ChangeEdgeElementValues(ByVal nodePath As String, ByVal n As Integer, ByVal xs() As String, ByVal ys() As String)
        Dim aNode As XmlNode = ImportSlideFile.MyXML.SelectSingleNode(nodePath)
        If Not aNode Is Nothing Then
            aNode.ChildNodes.Item(n).ChildNodes.Item(0).ChildNodes.Item(0).InnerText = xs(0)
            aNode.ChildNodes.Item(n).ChildNodes.Item(0).ChildNodes.Item(1).InnerText = ys(0)
            aNode.ChildNodes.Item(n).ChildNodes.Item(1).ChildNodes.Item(0).InnerText = xs(1)
            aNode.ChildNodes.Item(n).ChildNodes.Item(1).ChildNodes.Item(1).InnerText = ys(1)
            aNode.ChildNodes.Item(n).ChildNodes.Item(2).InnerText = "true"

            If xs(0) = xs(1) Then
                'rightside or leftside
                If Val(ys(1)) > Val(ys(0)) Then
                    'rightside
                    aNode.ChildNodes.Item(n).ChildNodes.Item(4).InnerText = "RightSide"
                Else
                    'leftside
                    aNode.ChildNodes.Item(n).ChildNodes.Item(4).InnerText = "LeftSide"
                End If
            Else
                'upper or lower
                If Val(xs(0)) < Val(xs(1)) Then
                    'lower
                    aNode.ChildNodes.Item(n).ChildNodes.Item(4).InnerText = "Lower"
                Else
                    'upper
                    aNode.ChildNodes.Item(n).ChildNodes.Item(4).InnerText = "Upper"
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Overwrites child 2 of edge n with false, the flag that ChangeEdgeElementValues sets to true,
    ''' so for an inner edge this must run after that call.
    ''' </summary>
    Public Sub SetInnerFlag(ByVal nodePath As String, ByVal n As Integer)
        Dim aNode As XmlNode = ImportSlideFile.MyXML.SelectSingleNode(nodePath)
        If Not aNode Is Nothing Then
            aNode.ChildNodes.Item(n).ChildNodes.Item(2).InnerText = "false"
        End If
    End Sub
    ''' <summary>
    ''' Replaces the whole content of child n with the edge count written as text; for example, 4
    ''' becomes the text 4.
    ''' </summary>
    Public Sub ChangeOuterEdgeValues(ByVal nodePath As String, ByVal n As Integer, ByVal edgeCounter As Integer)
        Dim aNode As XmlNode = ImportSlideFile.MyXML.SelectSingleNode(nodePath)
        If Not aNode Is Nothing Then
            aNode.ChildNodes.Item(n).InnerText = edgeCounter.ToString
        End If
    End Sub

End Module
End Namespace
