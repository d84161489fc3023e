' Stand-in for the maker's extension library Expand.Extensions, which can't be had: only the
' extension that Expand.Diag calls.
Namespace Expand.Extensions

    Public Module LongExtensions

        ''' <summary>A byte count as readable text in steps of 1024, e.g. 1536 gives "1.5 KB".</summary>
        <Runtime.CompilerServices.Extension()>
        Public Function ToFileSizeDisplay(Bytes As Long) As String
            Dim Units = {"B", "KB", "MB", "GB", "TB", "PB", "EB"}
            Dim Size As Double = Bytes
            Dim Unit = 0
            Do While Size >= 1024 AndAlso Unit < Units.Length - 1
                Size /= 1024
                Unit += 1
            Loop
            Return String.Format("{0:0.#} {1}", Size, Units(Unit))
        End Function

    End Module

End Namespace
