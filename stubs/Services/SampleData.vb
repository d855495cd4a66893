' Stand-in data store: the sample data that the stand-in services and the food-management back
' end read, from the plain text file SampleData.txt (one record a line: Kind|field|field...).
Imports System.Globalization
Imports System.IO

Namespace TALMEBEX.Stubs

    Public Class SampleData
        Private ReadOnly _records As New List(Of String())
        Private Shared _current As SampleData

        Public Sub New(ByVal lines As IEnumerable(Of String))
            For Each line As String In lines
                If line.Trim().Length > 0 AndAlso Not line.StartsWith("#") Then _records.Add(line.Split("|"c))
            Next
        End Sub

        ''' <summary>The sample data file that ships beside the program.</summary>
        Public Shared ReadOnly Property FilePath() As String
            Get
                Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SampleData.txt")
            End Get
        End Property

        ''' <summary>The file's data, read once.</summary>
        Public Shared ReadOnly Property Current() As SampleData
            Get
                If _current Is Nothing Then _current = New SampleData(File.ReadAllLines(FilePath))
                Return _current
            End Get
        End Property

        ''' <summary>The fields after the kind, of every record of that kind.</summary>
        Public Function Records(ByVal kind As String) As IEnumerable(Of String())
            Return From record In _records Where record(0) = kind Select record.Skip(1).ToArray()
        End Function

        ''' <summary>Record ids are small numbers in the file; the program uses Guids.</summary>
        Public Shared Function Id(ByVal text As String) As Guid
            If text.Length = 0 Then Return Guid.Empty
            Return New Guid(Integer.Parse(text), 0, 0, New Byte(7) {})
        End Function

        Public Shared Function Flag(ByVal text As String) As Boolean
            Return text = "Y"
        End Function

        Public Shared Function UtcDate(ByVal text As String) As DateTime
            Return DateTime.Parse(text, CultureInfo.InvariantCulture, DateTimeStyles.AssumeUniversal Or DateTimeStyles.AdjustToUniversal)
        End Function
    End Class

End Namespace
