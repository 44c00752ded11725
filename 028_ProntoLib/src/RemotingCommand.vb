Imports System.Text

''' <summary>
''' This class specifies format of complex remoting command. It represents serialized remoting command
''' Parameters of remoting command are seperated by spaces
''' </summary>
Public Class RemotingCommand
    ''' <summary>
    ''' Command string
    ''' </summary>
    Public commandString As String

    ''' <summary>
    ''' Parameters for the command
    ''' </summary>
    Public paramList As String()


    Public isEvent As Boolean

    Public Sub New(isEvent As Boolean, cmdString As String, onComplete As Action(Of Hashtable), paramList As ArrayList)
        Me.commandString = cmdString
        Me.isEvent = isEvent
        ' A null or empty list leaves paramList as Nothing, so ToString yields only the
        ' command.
        Me.AddParameters(paramList)
    End Sub

    '''<param name="parameters">List of parameters supplied along with command, if any</param>
    Private Sub AddParameters(parameters As ArrayList)
        If parameters Is Nothing Then
            Exit Sub
        End If
        If parameters.Count = 0 Then
            Exit Sub
        End If
        Dim count As Integer = parameters.Count
        paramList = New String(count - 1) {}
        For i As Integer = 0 To count - 1
            ' An element that is not a String is stored as Nothing.
            paramList(i) = TryCast(parameters(i), String)
        Next
    End Sub

    '''<summary>
    '''Returns the command followed by its parameters, separated by spaces
    '''</summary>
    Public Overrides Function ToString() As String
        Dim cmdString As New StringBuilder()
        cmdString.Append(commandString)
        If Me.paramList IsNot Nothing Then
            For i As Integer = 0 To paramList.Length - 1
                ' Each parameter gets a leading space, so "play" with "a" and "b" gives "play
                ' a b". A Nothing parameter still adds its space, leaving two spaces in a row.
                cmdString.Append(" " & paramList(i))
            Next
        End If

        Return cmdString.ToString()
    End Function
End Class
