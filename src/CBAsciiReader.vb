' Reads a text file line by line into a list and reports success as a Boolean instead of throwing.
Option Strict Off
Option Explicit On 

Friend Class CBASCIIReader
	
	Public Shared Function ReadFile(ByVal filename As String, ByRef context As System.Collections.ArrayList) As Boolean
		
        Dim s As IO.StreamReader
		
		Dim tempcontext As New System.Collections.ArrayList
		Dim lc As Integer
        Try
            s = IO.File.OpenText(filename)

            lc = -1
            Do While s.Peek >= 0
                lc = lc + 1
                tempcontext.Add(s.ReadLine)
            Loop

            'clean up
            s.Close()
            s.Dispose()
            s = Nothing

            ReadFile = True

        Catch ex As Exception
            ReadFile = False
        End Try
		
		'return tempcontext
		context = tempcontext
		tempcontext = Nothing

    End Function
End Class
