Namespace Passwordstate

    Public Class RandomPassword

        ''' <summary>
        ''' A random string from a cryptographic source, of upper case letters, lower case letters and
        ''' numbers as chosen, less the characters in ExcludeCharacters, between MinLength and
        ''' MaxLength long. The options whose role the callers don't show are taken and not used.
        ''' </summary>
        Public Shared Function Generate(ByVal UpperCase As Boolean, ByVal LowerCase As Boolean, ByVal MinLength As Integer, ByVal MaxLength As Integer,
                                        ByVal Option5 As Boolean, ByVal Numbers As Boolean, ByVal Option7 As Boolean, ByVal Option8 As Boolean,
                                        ByVal Option9 As Boolean, ByVal Option10 As Boolean, ByVal Option11 As String, ByVal Option12 As Boolean,
                                        ByVal Option13 As String, ByVal Option14 As Integer, ByVal Option15 As Integer, ByVal Option16 As String,
                                        ByVal Option17 As String, ByVal Option18 As Integer, ByVal ExcludeCharacters As String,
                                        ByVal Option20 As Boolean, ByVal Option21 As String) As String
            Dim strCharacters As String = ""
            If UpperCase Then strCharacters &= "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
            If LowerCase Then strCharacters &= "abcdefghijklmnopqrstuvwxyz"
            If Numbers Then strCharacters &= "0123456789"
            For Each c As Char In ExcludeCharacters
                strCharacters = strCharacters.Replace(c, "")
            Next

            Using random As RandomNumberGenerator = RandomNumberGenerator.Create()
                Dim intLength As Integer = MinLength + NextNumber(random, MaxLength - MinLength + 1)
                Dim result As New StringBuilder(intLength)
                For i As Integer = 1 To intLength
                    result.Append(strCharacters(NextNumber(random, strCharacters.Length)))
                Next
                Return result.ToString()
            End Using
        End Function

        ''' <summary>A uniform random number from 0 to below intCount.</summary>
        Private Shared Function NextNumber(ByVal random As RandomNumberGenerator, ByVal intCount As Integer) As Integer
            Dim bytes(3) As Byte
            Dim intLimit As UInteger = UInteger.MaxValue - (UInteger.MaxValue Mod CUInt(intCount))
            Dim intValue As UInteger
            Do
                random.GetBytes(bytes)
                intValue = BitConverter.ToUInt32(bytes, 0)
            Loop While intValue >= intLimit
            Return CInt(intValue Mod CUInt(intCount))
        End Function

    End Class

End Namespace
