' Turns progress counts into whole percentages, either for a single item or for one item within a
' run of equally weighted parts.
Option Strict On
Option Explicit On
Public Module Percentage

    Public Function PercentDone(ByVal intDone As Long, ByVal intMax As Long) As Integer
        ' A zero intMax gives an infinite or NaN quotient whose Integer conversion fails, and On
        ' Error Resume Next then leaves the result at 0.
        On Error Resume Next
        PercentDone = CType((100 * intDone) / (intMax), Integer)
    End Function
    Public Function PercentDone(ByVal intDone As Long, ByVal intMax As Long, ByVal currentPart As Integer, ByVal totalParts As Integer) As Integer
        On Error Resume Next
        Dim intMaxOverall As Integer
        Dim intDoneOverall As Integer
        Dim intCurrentFilePercent As Integer
        ' formula for overall percent done:
        '   intDoneOverall (percent) = intPartsForCompletedFiles(inPercent) + (intCurrentFilePercent / total files)
        '   intCurrentFilePercent = (100*intDone)/intMax
        '   intPartsForCompletedFiles = ((nCurrentPart-1)*100)/totalparts
        '   intDoneOverall = intPartsForCompletedFiles + (intCurrentFilePercent/TotalParts)
        intCurrentFilePercent = CType((100 * intDone) / (intMax), Integer)
        intMaxOverall = CType(((currentPart - 1) * 100) / totalParts, Integer) 'this is accurate for intMaxOverall
        ' Example: part 3 of 4 at 50% gives (2*100)/4 = 50, plus 50/4 = 12.5, which rounds to the
        ' even value 12, for 62.
        intDoneOverall = intMaxOverall + CType((intCurrentFilePercent / totalParts), Integer)
        PercentDone = intDoneOverall
    End Function
End Module
