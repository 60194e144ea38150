''' <summary>
''' Turns an expression in x into a comma-separated list of "parent&gt;child" edges. parse
''' normalizes the text and hands it to ap, which walks it recursively and adds one edge per node.
''' arrayToString separately expands a chain of "name=value" assignments into a single expression.
''' ap's ByRef counter is shared across all recursion levels, so nodes are numbered in the order
''' they are visited.
''' </summary>
Public Class cAP
    Public Shared Function arrayToString(ByVal data() As String) As String
        Dim varList As New Dictionary(Of String, String)
        Dim i As Integer
        For i = 0 To data.Count - 1
            data(i) = data(i).Replace(" ", "")
            ' Each line is split at its first "=", so a line without one throws. Earlier names are
            ' substituted as plain text, e.g. {"a=x+1","b=a*a"} returns "x+1*x+1".
            Dim variableName As String = data(i).Substring(0, data(i).IndexOf("="))
            Dim variableData As String = data(i).Substring(data(i).IndexOf("=") + 1)
            For Each item As KeyValuePair(Of String, String) In varList
                variableData = variableData.Replace(item.Key, item.Value)
            Next
            varList.Add(variableName, variableData)
            If i = data.Count - 1 Then
                Return variableData
            End If
        Next
        ' Reached only for an empty array.
        Return Nothing
    End Function
    Public Shared Function parse(ByVal data As String) As String
        'Remove all spaces, change "[" "]" to "(" ")"
        Dim nodeList As New List(Of String)
        Dim i As Integer
        ' Wrapping an x beside "+" as "(xx)" turns it into a bracketed group that ap can see:
        ' "x+x" becomes "(xx)+(xx)", which gives y>0, 0>x, 0>x.
        ap(nodeList, i, "y", data.Replace(" ", "").Replace("[", "(").Replace("]", ")").Replace("+x", "+(xx)").Replace("x+", "(xx)+"))

        'Remove default node y>0
        nodeList.Remove("y>0")

        'Collect and return the string
        Dim dataString As String = ""
        For Each item As String In nodeList
            dataString += (If(dataString = "", "", ",")) + item
        Next
        Return dataString
    End Function

    Public Shared Sub ap(ByRef list As List(Of String), ByRef id As Integer, ByVal parentNode As String, ByVal data As String)
        If data = "xx" Then
            list.Add(parentNode + ">" + "x")
        Else
            Dim ownNodeId As String = id
            list.Add(parentNode + ">" + ownNodeId)
            id += 1

            'Check if equation only have x, single x
            If data = "x" Then
                list.Add(ownNodeId + ">" + "x")
                Exit Sub
            End If

            Dim openBracketCount As Integer = 0, firstOpenBracketPoint As Integer = -1

            ' Only text inside top-level brackets becomes a child; anything outside them adds no
            ' edge, and an unclosed "(" is ignored.
            For k As Integer = 0 To data.Length - 1
                If data(k) = "(" Then
                    openBracketCount += 1

                    If firstOpenBracketPoint = -1 Then
                        firstOpenBracketPoint = k
                    End If
                End If

                If data(k) = ")" Then
                    openBracketCount -= 1
                End If

                If firstOpenBracketPoint > -1 AndAlso openBracketCount = 0 Then
                    ap(list, id, ownNodeId, data.Substring(firstOpenBracketPoint + 1, k - firstOpenBracketPoint - 1))
                    firstOpenBracketPoint = -1
                End If
            Next
        End If
    End Sub
End Class
