' Holds one Sudoku board as a 9-by-9 array of SudCell objects, each carrying its answer, current
' value, fixed (given) flag and a string of candidate digits, and generates, saves, loads, checks
' and solves it. GenerateNew builds a full answer grid by placing each digit once per row in
' random columns. It then picks givens in rotationally symmetric pairs until deduction alone can
' finish the grid, and trims or adds givens to suit the difficulty. Deduction runs
' CalculatePossibles, CalcPossiblesLevel2 and CalcPossiblesLevel3 in that order, each working on
' the candidate strings the one before left, and a single backup copy lets generation, guessing
' and hints try a change and roll it back. Puzzles round-trip through a small XML format holding
' every cell, the puzzle number, whose last digit encodes difficulty, and the elapsed time.
Namespace PocketSudoku


Public Class Sudoku

    Public Event FixedCells(ByVal cells As SudCellList)

    ''' <summary>
    ''' Working answer grid used only while GenerateNew builds a solution; index 0 is unused and a 0
    ''' entry means the cell is still empty.
    ''' </summary>
    Private pGrid(9, 9) As Short
    ''' <summary>
    ''' The board itself. Indexes run 1 to 9; row and column 0 exist in the array but are never
    ''' filled, so they stay Nothing.
    ''' </summary>
    Private pPuzzle(9, 9) As SudCell
    ''' <summary>
    ''' One level of undo for pPuzzle: BackupPuzzle overwrites it on every call, and RestorePuzzle
    ''' and RestorePossibles copy from it field by field into the existing cell objects.
    ''' </summary>
    Private pBackup(9, 9) As SudCell
    ''' <summary>
    ''' Doubles as the seed for rnd; its last decimal digit gives the difficulty, which is how Load
    ''' recovers the level from a saved number.
    ''' </summary>
    Private pPuzzleNumber As Long
    Private pDifficulty As level
    Private pElapsedSeconds As Long
    ''' <summary>
    ''' Seeded from pPuzzleNumber in GenerateNew, so the same puzzle number repeats the same
    ''' sequence of random draws.
    ''' </summary>
    Private rnd As Random
    ''' <summary>
    ''' Top row of each block, indexed by block number 1 to 9 with entry 0 as padding; block 5
    ''' starts at row 4.
    ''' </summary>
    Private blockRowStart() As Short = _
        New Short() {0, 1, 1, 1, 4, 4, 4, 7, 7, 7}
    ''' <summary>
    ''' Left column of each block, indexed the same way; with blockRowStart, block 6 spans rows 4 to
    ''' 6 and columns 7 to 9.
    ''' </summary>
    Private blockColStart() As Short = _
        New Short() {0, 1, 4, 7, 1, 4, 7, 1, 4, 7}
    Private lastDerivedCell As SudCell
    Private cellsToFix As New SudCellList
    ''' <summary>
    ''' Set by CalcPossiblesLevel2 to the first cell, in row-by-row order, that it narrowed to one
    ''' candidate; read by SolveOneCell and ClueCell.
    ''' </summary>
    Private firstKnownCell As SudCell
    ''' <summary>
    ''' Which unit narrowed firstKnownCell. It is not reset along with the cell, so it keeps its
    ''' last value, or Row by default, when no cell was narrowed.
    ''' </summary>
    Private firstKnownDomain As Domain

    ''' <summary>
    ''' Indexed by row then column, each 1 to 9; an index of 0 returns Nothing.
    ''' </summary>
    Default Public ReadOnly Property Puzzle(ByVal row As Short, ByVal col As Short) As SudCell
        Get
            Return pPuzzle(row, col)
        End Get
    End Property


    Public ReadOnly Property PuzzleNumber() As Long
        Get
            Return pPuzzleNumber
        End Get
    End Property

    Friend ReadOnly Property Difficulty() As level
        Get
            Return pDifficulty
        End Get
    End Property

    ''' <summary>
    ''' Only stored here; XML writes it when above zero and Load reads it back, defaulting to 0.
    ''' </summary>
    Public Property ElapsedSeconds() As Long
        Get
            Return pElapsedSeconds
        End Get
        Set(ByVal value As Long)
            pElapsedSeconds = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing until CalcPossiblesLevel2 has run and found a hidden single.
    ''' </summary>
    Public ReadOnly Property ClueCell() As SudCell
        Get
            Return firstKnownCell
        End Get
    End Property

    ''' <summary>
    ''' Gives the enum name, Row, Column or Block.
    ''' </summary>
    Public ReadOnly Property ClueDomain() As String
        Get
            Return firstKnownDomain.ToString()
        End Get
    End Property

    ''' <summary>
    ''' True only when every cell's value matches its stored answer, so any empty cell makes it
    ''' False unless its answer is also 0.
    ''' </summary>
    Public Function CheckValues() As Boolean

        For row As Short = 1 To 9
            For col As Short = 1 To 9
                If pPuzzle(row, col).Value <> pPuzzle(row, col).Ans Then
                    Return False
                End If
            Next
        Next

        Return True

    End Function


    ''' <summary>
    ''' Tries the quick comparison against Ans first, then falls back to checking the rules.
    ''' </summary>
    Public Function CheckSolution() As Boolean

        Dim block As Short
        Dim index As Short

        If CheckValues() Then
            Return True
        End If

        ' Stops on any empty cell; with all 81 filled, the scan below only needs to show each
        ' digit is present, because nine cells holding all nine digits can hold no repeat.
        If KnownCells() < 81 Then
            Return False
        End If

        ' Every digit 1 to 9 must appear in every row, column and block. This accepts a full,
        ' valid grid even when it differs from Ans.
        For digit As Short = 1 To 9
            For index = 1 To 9
                If Not InRow(index, digit) Then
                    Return False
                End If
            Next
            For index = 1 To 9
                If Not InCol(index, digit) Then
                    Return False
                End If
            Next
            For block = 1 To 9
                If Not InBlock(block, digit) Then
                    Return False
                End If
            Next
        Next

        Return True

    End Function


    ''' <summary>
    ''' The numeric values matter: they are the last digit of a puzzle number, and any digit above 3
    ''' read back is mapped to Advanced.
    ''' </summary>
    Friend Enum level As Short
        Beginner = 0
        Intermediate = 1
        Advanced = 2
        Supreme = 3
    End Enum

    ''' <summary>
    ''' Names which unit produced a hidden single; its ToString text appears in hints.
    ''' </summary>
    Private Enum Domain As Byte
        Row
        Column
        Block
    End Enum

    ''' <summary>
    ''' Returns False when no answer grid is built in 20 attempts or no acceptable set of givens is
    ''' found in 30; on True, only the givens hold values.
    ''' </summary>
    Public Function GenerateNew( _
     Optional ByVal difficulty As Short = level.Beginner, _
     Optional ByVal seed As Long = 0) As Boolean

        Dim attempts As Short
        Dim grid(9, 9) As Short
        Dim cell As SudCell
        Dim col As Short
        Dim ok As Boolean
        Dim num As Short
        Dim row As Short
        Dim s As String
        Dim tries As Short

        ' A positive seed replays that puzzle number; otherwise a new number is built from the
        ' clock.
        If seed > 0 Then
            pPuzzleNumber = seed
            s = seed.ToString()
            ' The last digit of a puzzle number is its difficulty. Digits 4 to 9 fall back to
            ' Advanced, here and in Load.
            pDifficulty = CType(s.Substring(s.Length - 1, 1), Short)
            If pDifficulty > level.Supreme Then
                pDifficulty = level.Advanced
            End If
        Else
            ' Seconds since midnight times day of month: 10:00:00 on day 3 gives 36000 × 3 =
            ' 108000, and difficulty 1 then makes 1080001. The largest value, 86399 × 31 × 10 + 3,
            ' still fits in the Integer that seeds rnd.
            pPuzzleNumber = ((DateAndTime.Now.Hour * 3600) + (DateAndTime.Now.Minute * 60) + DateAndTime.Now.Second) * Date.Now.Day
            pPuzzleNumber = (pPuzzleNumber * 10) + difficulty
            pDifficulty = difficulty
        End If
        rnd = New Random(CInt(pPuzzleNumber))

        ' Builds the answer grid digit by digit. After each digit that places cleanly, grid takes
        ' a copy of pGrid; a failed placement restores pGrid from that copy and retries, and 20
        ' failures in a row abandon the attempt and start over from an emptied pGrid.
        Do
            For row = 1 To 9
                For col = 1 To 9
                    pGrid(row, col) = 0
                Next
            Next
            num = 1
            tries = 0
            Do While num <= 9 And tries < 20
                If PlaceNumber(num) Then
                    grid = CType(pGrid.Clone(), Short(,))
                    num += 1
                    tries = 0
                Else
                    tries += 1
                    pGrid = CType(grid.Clone(), Short(,))
                End If
                ' Keeps the Windows Forms message loop running during a search that can take many
                ' rounds.
                Windows.Forms.Application.DoEvents()
            Loop
            If num > 9 Then Exit Do
            attempts += 1
        Loop While attempts < 20

        If attempts >= 20 Then
            Return False
        End If

        ' Copies the finished answer grid into new cells, recording each one's row, column and
        ' block.
        For row = 1 To 9
            For col = 1 To 9
                cell = New SudCell()
                cell.Ans = pGrid(row, col)
                cell.Col = col
                cell.Row = row
                cell.Block = GetBlock(row, col)
                pPuzzle(row, col) = cell
            Next
        Next

        ' Each attempt at choosing givens is undone from the backup before the next; rnd keeps
        ' advancing, so retries draw different cells.
        attempts = 0
        Do
            BackupPuzzle()
            ok = DetermineFixedCells(pDifficulty)
            If ok Then Exit Do
            RestorePuzzle()
            attempts += 1
            Windows.Forms.Application.DoEvents()
        Loop While attempts < 30

        If attempts >= 30 Then
            Return False
        End If

        ' DetermineFixedCells leaves deduced values behind; wiping them leaves only the givens for
        ' the player.
        ClearDerivedCells()

        Return True

    End Function

    ''' <summary>
    ''' Empties the board for manual entry, reusing existing cell objects so references already held
    ''' to them stay attached to the board.
    ''' </summary>
    Public Sub InitializeNewPuzzle()

        Dim cell As SudCell
        Dim col As Short

        For row As Short = 1 To 9
            For col = 1 To 9
                cell = pPuzzle(row, col)
                If cell Is Nothing Then
                    cell = New SudCell()
                End If
                cell.Ans = 0
                cell.Value = 0
                cell.Fixed = False
                cell.Possible = ""
                cell.Col = col
                cell.Row = row
                cell.Block = GetBlock(row, col)
                pPuzzle(row, col) = cell
            Next
        Next

        pPuzzleNumber = 0
    End Sub

    ''' <summary>
    ''' Accepts either a file path or, when the text starts with "&lt;", the XML itself, in the
    ''' format XML writes. Any failure is rethrown as an ApplicationException with the original
    ''' message; otherwise it returns True.
    ''' </summary>
    Public Function Load(ByVal fname As String) As Boolean

        Dim cell As SudCell
        Dim col As Short
        Dim doc As Xml.XmlDocument = New Xml.XmlDocument()
        Dim ele, node As Xml.XmlElement
        Dim row As Short
        Dim rows As Xml.XmlElement
        Dim s As String

        Try
            ' Stops the parser from fetching external resources such as a DTD.
            doc.XmlResolver = Nothing
            If fname.StartsWith("<") Then
                doc.LoadXml(fname)
            Else
                doc.Load(fname)
            End If
            ' Grid is looked up as a direct child of the root; when it is absent, GridRow elements
            ' are taken straight from the root.
            ele = CType(SelectSingleNode(doc.DocumentElement, "Grid"), _
             Xml.XmlElement)
            If ele Is Nothing Then ele = doc.DocumentElement
            ' Every child of the grid element is cast to XmlElement, so a non-element child such
            ' as an XML comment makes the loop throw.
            For Each rows In ele.ChildNodes
                If rows.Name = "GridRow" Then
                    ' Columns come from position within the row, not from an attribute: the first
                    ' cell element is column 1, the next column 2, and so on.
                    row = CType(rows.GetAttribute("row"), Short)
                    col = 0
                    For Each node In rows.ChildNodes
                        col = col + 1
                        cell = New SudCell()
                        cell.Col = col
                        cell.Row = row
                        cell.Block = GetBlock(row, col)
                        ' GetAttribute returns an empty string for a missing attribute, which
                        ' fails to convert, so ans, value and fixed are required; fixed converts
                        ' from the True or False text that XML writes.
                        cell.Ans = CType(node.GetAttribute("ans"), _
                         Short)
                        cell.Value = CType(node.GetAttribute("value"), _
                         Short)
                        cell.Fixed = CType(node.GetAttribute("fixed"), _
                         Boolean)
                        If node.HasAttribute("possible") Then
                            cell.Possible = node.GetAttribute("possible")
                        Else
                            cell.Possible = ""
                        End If
                        pPuzzle(row, col) = cell
                    Next
                End If
            Next
            ' The stored number restores the difficulty from its last digit as GenerateNew does;
            ' with no number the puzzle number becomes 0 and the difficulty is left unchanged.
            s = GetNodeText(doc.DocumentElement, "Info/number")
            If s.Length Then
                pPuzzleNumber = CType(s, Long)
                pDifficulty = CType(s.Substring(s.Length - 1, 1),  _
                 Short)
                If pDifficulty > level.Supreme Then
                    pDifficulty = level.Advanced
                End If
            Else
                pPuzzleNumber = 0
            End If
            ' Elapsed time is optional because XML omits it when zero.
            s = GetNodeText(doc.DocumentElement, "Info/elapsed")
            If s.Length Then
                pElapsedSeconds = CType(s, Long)
            Else
                pElapsedSeconds = 0
            End If
        Catch e As Exception
            Throw New ApplicationException(e.Message)
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Overwrites any existing file with the XML text; any failure becomes an ApplicationException
    ''' naming the file, without the original message.
    ''' </summary>
    Public Sub Save(ByVal fname As String)

        Dim file As System.IO.StreamWriter

        Try
            file = New System.IO.StreamWriter(fname, False)
            Using file
                file.Write(XML())
                file.Close()
            End Using
        Catch e As Exception
            Throw New ApplicationException( _
             "Unable to write file " & fname)
        End Try

    End Sub

    ''' <summary>
    ''' Deduces values without guessing: each pass rebuilds candidates with all three levels and
    ''' writes every single-candidate cell, repeating until a pass writes nothing. Written values
    ''' are not marked fixed. Only empty cells carry candidates, so each repeating pass fills at
    ''' least one and there are at most 81. Returns True only when all 81 cells hold values; it does
    ''' not compare them with Ans.
    ''' </summary>
    Public Function SolveKnown() As Boolean

        Dim cell As SudCell
        Dim col As Short
        Dim ok As Boolean = False
        Dim s As String

        Do
            CalculatePossibles()
            CalcPossiblesLevel2()
            CalcPossiblesLevel3()
            ok = False
            For row As Short = 1 To 9
                For col = 1 To 9
                    cell = pPuzzle(row, col)
                    s = cell.Possible
                    ' All singles found in one pass are written from the same candidate snapshot;
                    ' the next pass rebuilds candidates around them.
                    If s.Length = 1 Then
                        cell.Value = CType(cell.Possible, Short)
                        ok = True
                    End If
                Next
            Next
        Loop While ok
        Return (KnownCells() = 81)

    End Function

    ''' <summary>
    ''' This is one level of guessing. For each block, each candidate of its empty cell with the
    ''' fewest candidates is tried, followed by deduction. The first guess that completes the grid
    ''' with a valid solution is kept and the others are rolled back. Candidate strings are used
    ''' as they stand when called.
    ''' </summary>
    Public Sub SolveWithGuess()

        Dim ans As String
        Dim i As Short
        Dim block As Short
        Dim cell As SudCell

        For block = 1 To 9
            ' Nothing when the block has no empty cell, and the block is then skipped.
            cell = CellWithLeastPossibilities(block)
            If cell IsNot Nothing Then
                ans = cell.Possible
                For i = 0 To ans.Length - 1
                    ' Each guess starts from the board as it was on entry, because every failed
                    ' guess is restored before the next backup.
                    BackupPuzzle()
                    cell.Value = CType(ans.Substring(i, 1), Short)
                    If SolveKnown() AndAlso CheckSolution() Then Exit Sub
                    RestorePuzzle()
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Produces one hint without changing any value. Returns an empty string when the board is
    ''' full, "error=" and a message when a filled cell is wrong or no rule applies, and otherwise
    ''' text such as "3,7=5. ..." giving row, column and digit.
    ''' </summary>
    Public Function SolveOneCell() As String

        Dim cell As SudCell
        Dim num As Short
        Dim ok As Boolean = False
        Dim s As String

        If KnownCells() = 81 Then Return ""

        num = NumberIncorrect()
        If num > 0 Then
            If num = 1 Then
                s = "There is one incorrect cell."
            Else
                s = "There are " & CStr(num) & " incorrect cells."
            End If
            Return "error=" & s
        End If

        ' The backup serves only RestorePossibles below, which puts back the candidate strings
        ' these calculations overwrite.
        BackupPuzzle()
        CalculatePossibles()
        CalcPossiblesLevel2()
        ' Hidden singles are reported first, naming the unit in lower case, such as "row".
        If firstKnownCell IsNot Nothing Then
            s = CStr(firstKnownCell.Row) & "," & _
             CStr(firstKnownCell.Col) & "=" & _
             firstKnownCell.Possible
            s &= ". This number cannot go anywhere else in same " & _
             firstKnownDomain.ToString().ToLower() & "."
            RestorePossibles()
            Return s
        End If

        ' Reaching here means level 2 narrowed no cell, so a single-candidate cell got that way
        ' from row, column and block elimination alone.
        cell = CellWithOnePossib()
        If cell IsNot Nothing Then
            s = CStr(cell.Row) & "," & _
             CStr(cell.Col) & "=" & _
             cell.Possible & _
             ". All other numbers are either in the same block, row or column."
            RestorePossibles()
            Return s
        End If

        ' Only then are naked pairs removed, which may leave a new single.
        CalcPossiblesLevel3()
        cell = CellWithOnePossib()
        If cell IsNot Nothing Then
            s = CStr(cell.Row) & "," & _
             CStr(cell.Col) & "=" & _
             cell.Possible & _
             ". Only valid number after eliminating number pairs."
            RestorePossibles()
            Return s
        End If

        RestorePossibles()
        Return "error=" & "I am stuck - would have to guess at this point."

    End Function

    ''' <summary>
    ''' Counts filled cells whose value differs from the answer; empty cells are never counted.
    ''' </summary>
    Public Function NumberIncorrect() As Short

        Dim col As Short
        Dim num As Short

        For row As Short = 1 To 9
            For col = 1 To 9
                If pPuzzle(row, col).Value > 0 And _
                 pPuzzle(row, col).Value <> pPuzzle(row, col).Ans Then
                    num += 1
                End If
            Next
        Next

        Return num

    End Function

    ''' <summary>
    ''' Temporarily clears the cell so its own value is not found in its row, column or block, then
    ''' puts the value back. For an empty cell the search is for 0 and finds the cell itself, so an
    ''' empty cell is always reported illegal.
    ''' </summary>
    Public Function IllegalValue( _
     ByVal cell As SudCell) As Boolean

        Dim val As Short = cell.Value

        cell.Value = 0
        Dim illegal As Boolean
        If InRow(cell.Row, val) Then
            illegal = True
        ElseIf InCol(cell.Col, val) Then
            illegal = True
        ElseIf InBlock(cell.Block, val) Then
            illegal = True
        End If

        cell.Value = val
        Return illegal

    End Function

    ''' <summary>
    ''' Rebuilds every candidate string from placed values: a filled cell gets an empty string, an
    ''' empty cell gets the digits absent from its row, column and block in ascending order, such as
    ''' "1479". PairInRow and PairInCol rely on that order when comparing whole strings.
    ''' </summary>
    Public Sub CalculatePossibles()

        Dim cell As SudCell
        Dim col, num As Short

        For row As Short = 1 To 9
            For col = 1 To 9
                pPuzzle(row, col).Possible = ""
                If pPuzzle(row, col).Value = 0 Then
                    cell = pPuzzle(row, col)
                    For num = 1 To 9
                        ' The Then branch is empty: a digit is appended only when none of the
                        ' three checks finds it.
                        If InBlock(cell.Block, num) Or _
                         InRow(cell.Row, num) Or InCol(cell.Col, num) Then
                        Else
                            cell.Possible &= num.ToString()
                        End If
                    Next
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Finds hidden singles: a candidate that no other cell of the same block, row or column still
    ''' lists must go in this cell, so its candidates are cut to that digit. Cells are visited row
    ''' by row and later cells see earlier cuts. It reads only candidate strings, so
    ''' CalculatePossibles must run first.
    ''' </summary>
    Public Sub CalcPossiblesLevel2()

        Dim cell As SudCell
        Dim i As Short
        Dim number As Char
        Dim s As String

        firstKnownCell = Nothing
        For row As Short = 1 To 9
            For col As Short = 1 To 9
                cell = pPuzzle(row, col)
                s = cell.Possible
                ' s holds the candidates from before any cut, and Exit For ends the scan once a
                ' digit is chosen.
                For i = 0 To s.Length - 1
                    number = CType(s.Substring(i, 1), Char)
                    ' Block is checked before row and row before column; the first unit that
                    ' isolates the digit is the one recorded.
                    If Not PossibleInBlock(cell, number) Then
                        cell.Possible = number
                        If firstKnownCell Is Nothing Then
                            firstKnownCell = cell
                            firstKnownDomain = Domain.Block
                        End If
                        Exit For
                    End If
                    If Not PossibleInRow(cell, number) Then
                        cell.Possible = number
                        If firstKnownCell Is Nothing Then
                            firstKnownCell = cell
                            firstKnownDomain = Domain.Row
                        End If
                        Exit For
                    End If
                    If Not PossibleInCol(cell, number) Then
                        cell.Possible = number
                        If firstKnownCell Is Nothing Then
                            firstKnownCell = cell
                            firstKnownDomain = Domain.Column
                        End If
                        Exit For
                    End If
                Next
            Next
        Next

    End Sub

    ''' <summary>
    ''' Removes naked pairs in rows and then in columns: when two cells of a unit share the same two
    ''' candidates, those digits must go there and are removed from every other cell. At most one
    ''' pair per row and per column is handled per call, and blocks are not checked.
    ''' </summary>
    Public Sub CalcPossiblesLevel3()

        Dim cell As SudCell
        Dim col As Short
        Dim num1, num2 As Char
        Dim s As String

        For row As Short = 1 To 9
            s = PairInRow(row)
            If s.Length = 0 Then Continue For
            num1 = CType(s.Substring(0, 1), Char)
            num2 = CType(s.Substring(1, 1), Char)
            For col = 1 To 9
                cell = pPuzzle(row, col)
                ' Cells equal to the pair string are skipped, sparing both members of the pair;
                ' for pair "36", a cell with "136" becomes "1", and filled cells with empty
                ' strings lose nothing.
                If cell.Possible = s Then Continue For
                If cell.Possible.IndexOf(num1) >= 0 Then
                    cell.Possible = cell.Possible.Replace(num1, "")
                End If
                If cell.Possible.IndexOf(num2) >= 0 Then
                    cell.Possible = cell.Possible.Replace(num2, "")
                End If
            Next
        Next

        For col = 1 To 9
            s = PairInCol(col)
            If s.Length = 0 Then Continue For
            num1 = CType(s.Substring(0, 1), Char)
            num2 = CType(s.Substring(1, 1), Char)
            For row As Short = 1 To 9
                cell = pPuzzle(row, col)
                If cell.Possible = s Then Continue For
                If cell.Possible.IndexOf(num1) >= 0 Then
                    cell.Possible = cell.Possible.Replace(num1, "")
                End If
                If cell.Possible.IndexOf(num2) >= 0 Then
                    cell.Possible = cell.Possible.Replace(num2, "")
                End If
            Next
        Next

    End Sub

    Public Function NumberFixed() As Short

        Dim num As Short = 0
        Dim col As Short

        For row As Short = 1 To 9
            For col = 1 To 9
                If pPuzzle(row, col).Fixed Then
                    num += 1
                End If
            Next
        Next

        Return num

    End Function

    ''' <summary>
    ''' Counts cells holding any value, given, deduced or entered, correct or not.
    ''' </summary>
    Public Function KnownCells() As Short

        Dim num As Short = 0
        Dim col As Short

        For row As Short = 1 To 9
            For col = 1 To 9
                If pPuzzle(row, col).Value > 0 Then
                    num += 1
                End If
            Next
        Next

        Return num

    End Function

    ''' <summary>
    ''' Leaves only the givens: every non-fixed cell loses its value and candidates, so a following
    ''' SolveKnown measures what the givens alone allow.
    ''' </summary>
    Public Sub ClearDerivedCells()

        Dim col As Short

        For row As Short = 1 To 9
            For col = 1 To 9
                If Not pPuzzle(row, col).Fixed Then
                    pPuzzle(row, col).Value = 0
                    pPuzzle(row, col).Possible = ""
                End If
            Next
        Next

    End Sub

    Public Sub ClearPossibilities()

        Dim col As Short

        For row As Short = 1 To 9
            For col = 1 To 9
                pPuzzle(row, col).Possible = ""
            Next
        Next

    End Sub

    ''' <summary>
    ''' Serializes the board in the format Load reads: one GridRow per row with one cell element per
    ''' column in order, then an Info section with the puzzle number, elapsed seconds when above
    ''' zero and an optional comment. Attributes are built with apostrophes, and every apostrophe in
    ''' the result, including any in the comment, then becomes a double quote.
    ''' </summary>
    Public Function XML(Optional ByVal comment As String = "") As String

        Dim col As Short
        Dim sb As System.Text.StringBuilder

        sb = New System.Text.StringBuilder("<SudokuPuzzle>")

        sb.Append(vbCrLf & "<Grid>")
        For row As Short = 1 To 9
            sb.Append(vbCrLf & "<GridRow row='" & CStr(row) & "'>")
            For col = 1 To 9
                sb.Append("<cell ans='" & _
                 CStr(pPuzzle(row, col).Ans) & _
                 "' value='" & CStr(pPuzzle(row, col).Value) & _
                 "' fixed='" & pPuzzle(row, col).Fixed.ToString() & _
                 "'")
                ' Candidates are written only when present; Load treats a missing possible
                ' attribute as empty.
                If pPuzzle(row, col).Possible.Length Then
                    sb.Append(" possible='" & _
                     pPuzzle(row, col).Possible & "'")
                End If
                sb.Append("/>")
            Next
            sb.Append("</GridRow>")
        Next
        sb.Append(vbCrLf & "</Grid>")
        sb.Append(vbCrLf & "<Info><number>" & _
         CStr(pPuzzleNumber) & "</number>")
        If pElapsedSeconds > 0 Then
            sb.Append(vbCrLf & "<elapsed>" & _
             pElapsedSeconds.ToString() & "</elapsed>")
        End If
        If comment.Length Then
            sb.Append(vbCrLf & "<comment>" & comment & "</comment>")
        End If
        sb.Append(vbCrLf & "</Info>" & vbCrLf & "</SudokuPuzzle>")

        Return sb.Replace(Chr(39), Chr(34)).ToString()

    End Function

    ''' <summary>
    ''' Places one copy of number in each row of pGrid, in an empty cell whose column and block do
    ''' not yet hold it. Returns False as soon as a row has no such cell, leaving the digit partly
    ''' placed for GenerateNew to undo from its copy.
    ''' </summary>
    Private Function PlaceNumber( _
     ByVal number As Short) As Boolean

        Dim block As Short
        ' Flags indexed 1 to 9 by column and by block record where this number has already gone.
        Dim blockFlag(9) As Boolean
        Dim colFlag(9) As Boolean
        Dim col As Short
        Dim startCol As Short

        For row As Short = 1 To 9
            ' Next(1, 10) excludes its upper bound, so the starting column is 1 to 9. The scan
            ' wraps from 9 back to 1 and gives up when it returns to the start column.
            col = CType(rnd.Next(1, 10), Short)
            startCol = col
            block = GetBlock(row, col)
            ' With start column 8 the order tried is 8, 9, 1, 2 and on to 7, so each of the nine
            ' columns is tried once before giving up.
            While colFlag(col) Or blockFlag(block) Or _
             pGrid(row, col) > 0
                col += 1
                If col > 9 Then col = 1
                If col = startCol Then
                    Return False
                End If
                block = GetBlock(row, col)
            End While
            pGrid(row, col) = number
            colFlag(col) = True
            blockFlag(block) = True
        Next

        Return True

    End Function

    ''' <summary>
    ''' Blocks are numbered 1 to 9 across and then down; row 5, column 8 falls in block 6.
    ''' </summary>
    Private Function GetBlock( _
     ByVal row As Short, _
     ByVal col As Short) As Short

        Dim block As Short

        If row < 4 Then
            If col < 4 Then
                block = 1
            ElseIf col < 7 Then
                block = 2
            Else
                block = 3
            End If
        ElseIf row < 7 Then
            If col < 4 Then
                block = 4
            ElseIf col < 7 Then
                block = 5
            Else
                block = 6
            End If
        Else
            If col < 4 Then
                block = 7
            ElseIf col < 7 Then
                block = 8
            Else
                block = 9
            End If
        End If

        Return block

    End Function

    ''' <summary>
    ''' Chooses givens on a board whose cells hold only answers, then adjusts their count to suit
    ''' the difficulty. Returns whether the level's targets are met; GenerateNew restores the board
    ''' and retries when they are not.
    ''' </summary>
    Private Function DetermineFixedCells( _
     ByVal difficulty As level) As Boolean

        Dim done As Boolean
        Dim cell As SudCell
        Dim num, pCnt As Short
        Dim symmetric As Boolean
        Dim tries As Short

        ' tries grows by 1 when the center is fixed and by 2 for any other pair, so it follows how
        ' many givens this loop has added.
        tries = 0
        Do

            cell = Nothing

            ' About the first ten givens are random; after that the cell with the most candidates
            ' is fixed, and past twenty a cell from MultipleSolutionFix is tried first.
            If tries > 10 Then
                If tries > 20 Then
                    ' The candidate strings read here are those left by the previous SolveKnown
                    ' call below.
                    cell = MultipleSolutionFix()
                    If cell Is Nothing Then
                        cell = CellWithMostPossibilities()
                    End If
                Else
                    CalculatePossibles()
                    CalcPossiblesLevel2()
                    cell = CellWithMostPossibilities()
                End If
            End If

            If cell Is Nothing Then
                cell = RandomUnfixedCell()
            End If
            ' Fixing in rotated pairs keeps the givens symmetric about the center.
            FixCellPair(cell)
            If cell.Row = 5 And cell.Col = 5 Then
                tries += 1
            Else
                tries += 2
            End If

            ' Once about twenty givens exist, each round tests whether deduction from the givens
            ' alone fills the grid and stops adding when it does.
            If tries >= 20 Then
                ClearDerivedCells()
                If SolveKnown() Then Exit Do
            End If

            Windows.Forms.Application.DoEvents()

        Loop While tries < 81

        num = NumberFixed()

        ' Only Supreme drops symmetry, so single cells can be removed.
        symmetric = difficulty <> level.Supreme
        Select Case difficulty
            ' Beginner: over 34 givens are trimmed to 34; otherwise 18 or more single-candidate
            ' cells pass, and fewer lead to adding givens up to 34.
            Case level.Beginner
                If num > 34 Then
                    done = ReduceFixedCells(34, symmetric)
                Else
                    If OnePossibCnt() >= 18 Then
                        done = True
                    Else
                        done = IncreaseFixedCells(34, symmetric)
                    End If
                End If
            ' Intermediate: over 30 givens are trimmed to 30, and to 28 when 18 or more cells
            ' still have one candidate; 28 to 30 givens pass; under 28 passes only with 12 to 17
            ' single-candidate cells, else givens are added up to 28.
            Case level.Intermediate
                If num > 30 Then
                    done = ReduceFixedCells(30, symmetric)
                    If OnePossibCnt() >= 18 Then
                        done = ReduceFixedCells(28, symmetric)
                    End If
                Else
                    If num < 28 Then
                        pCnt = OnePossibCnt()
                        If pCnt > 11 And _
                         pCnt < 18 Then
                            done = True
                        Else
                            done = IncreaseFixedCells(28, symmetric)
                        End If
                    Else
                        done = True
                    End If
                End If
            ' Advanced: the negative target removes every given that can go and then requires at
            ' most 27; failing that, the board still passes with at most 12 single-candidate cells
            ' and under 30 givens.
            Case level.Advanced
                If num > 27 Then
                    done = ReduceFixedCells(-27, symmetric)
                    If Not done Then
                        If OnePossibCnt() <= 12 And _
                         NumberFixed() < 30 Then
                            done = True
                        End If
                    End If
                Else
                    done = True
                End If
            ' Supreme: givens are removed singly, at most 24 may remain, and more than 10
            ' single-candidate cells fails the level.
            Case level.Supreme
                done = ReduceFixedCells(-24, symmetric)
                If OnePossibCnt() > 10 Then done = False
        End Select

        Return done

    End Function

    ''' <summary>
    ''' Adds givens by fixing cells that deduction reaches at once, from candidates computed after
    ''' clearing derived values. Candidates are not recalculated inside the loop; each fix empties
    ''' the chosen cell's string, so the loop works through the singles found up front. Returns True
    ''' on reaching target and False when none are left.
    ''' </summary>
    Private Function IncreaseFixedCells( _
     ByVal target As Short, _
     ByVal symmetric As Boolean) As Boolean

        Dim cell As SudCell
        Dim num As Short

        num = NumberFixed()

        If num >= target Then Return True

        ClearDerivedCells()
        CalculatePossibles()
        CalcPossiblesLevel2()
        CalcPossiblesLevel3()

        Do
            cell = CellWithOnePossib()
            If cell Is Nothing Then Return False
            If symmetric Then
                FixCellPair(cell)
                ' The center is its own rotation partner, so fixing it adds one given, not two.
                If cell.Row = 5 And cell.Col = 5 Then
                    num += 1
                Else
                    num += 2
                End If
            Else
                FixCell(cell)
                num += 1
            End If
            If num >= target Then Return True
        Loop

    End Function

    ''' <summary>
    ''' Removes givens singly or in rotated pairs, keeping a removal only if SolveKnown can still
    ''' fill all 81 cells from the rest, and re-fixing it otherwise; cells are tried in row order. A
    ''' positive target stops once reached and returns True. A negative target never stops early,
    ''' since no count is at or below it, and the result is whether at most its absolute value
    ''' remain: with -27 and 31 givens, at least four must go.
    ''' </summary>
    Private Function ReduceFixedCells( _
     ByVal target As Short, _
     ByVal symmetric As Boolean) As Boolean

        Dim col, max As Short
        Dim cnt As Short

        cnt = NumberFixed()

        If cnt <= target Then Return True

        If symmetric Then
            max = 5
        Else
            max = 9
        End If

        ' With symmetric on, only rows 1 to 5 are visited, and each removal also clears the
        ' rotated partner.
        For row As Short = 1 To max
            For col = 1 To 9
                If pPuzzle(row, col).Fixed Then

                    If symmetric Then
                        UnFixCellPair(pPuzzle(row, col))
                    Else
                        UnFixCell(pPuzzle(row, col))
                    End If

                    ClearDerivedCells()
                    If SolveKnown() Then
                        If symmetric Then
                            If row = 5 And col = 5 Then
                                cnt -= 1
                            Else
                                cnt -= 2
                            End If
                        Else
                            cnt -= 1
                        End If
                        If cnt <= target Then Return True
                    Else
                        If symmetric Then
                            FixCellPair(pPuzzle(row, col))
                        Else
                            FixCell(pPuzzle(row, col))
                        End If
                    End If
                End If
            Next
            Windows.Forms.Application.DoEvents()
        Next

        If target < 0 Then
            Return cnt <= Math.Abs(target)
        End If

        Return False

    End Function

    ''' <summary>
    ''' Counts cells the givens leave with a single candidate after all three levels;
    ''' DetermineFixedCells compares this against each level's limits. With recalc False the strings
    ''' are counted as they stand.
    ''' </summary>
    Private Function OnePossibCnt( _
     Optional ByVal recalc As Boolean = True) As Short

        Dim cell As SudCell
        Dim cnt As Short
        Dim col As Short

        If recalc Then
            ClearDerivedCells()
            CalculatePossibles()
            CalcPossiblesLevel2()
            CalcPossiblesLevel3()
        End If

        ' Because non-fixed values are wiped first, the count reflects the givens alone.
        For row As Short = 1 To 9
            For col = 1 To 9
                cell = pPuzzle(row, col)
                If cell.Possible.Length = 1 Then cnt += 1
            Next
        Next

        Return cnt

    End Function

    ''' <summary>
    ''' Returns the first two-candidate string that appears twice in the row, or an empty string.
    ''' Searching the first eight slots of values is enough, since at most eight cells precede the
    ''' ninth. If column 2 and column 7 both hold "36", it returns "36" on reaching column 7.
    ''' </summary>
    Private Function PairInRow( _
     ByVal row As Short) As String

        Dim col As Short
        Dim num As Short
        Dim s As String
        Dim values() As String

        values = New String() {"", "", "", "", "", "", "", "", "", ""}
        num = -1

        For col = 1 To 9
            If pPuzzle(row, col).Possible.Length = 2 Then
                s = pPuzzle(row, col).Possible
                If num >= 0 Then
                    If Array.IndexOf(values, s, 0, 8) >= 0 Then
                        Return s
                    End If
                End If
                num += 1
                values(num) = s
            End If
        Next

        Return ""

    End Function

    ''' <summary>
    ''' Same search down a column.
    ''' </summary>
    Private Function PairInCol( _
     ByVal col As Short) As String

        Dim num As Short
        Dim s As String
        Dim values() As String

        values = New String() {"", "", "", "", "", "", "", "", "", ""}
        num = -1

        For row As Short = 1 To 9
            If pPuzzle(row, col).Possible.Length = 2 Then
                s = pPuzzle(row, col).Possible
                If num >= 0 Then
                    If Array.IndexOf(values, s, 0, 8) >= 0 Then
                        Return s
                    End If
                End If
                num += 1
                values(num) = s
            End If
        Next

        Return ""


    End Function

    ''' <summary>
    ''' True when any other cell of the block still lists the digit; the cell itself is skipped by
    ''' reference.
    ''' </summary>
    Private Function PossibleInBlock( _
     ByVal cell As SudCell, _
     ByVal numChar As Char) As Boolean

        Dim block As Short = cell.Block

        For row As Short = blockRowStart(block) To _
         blockRowStart(block) + 2
            For col As Short = blockColStart(block) To _
             blockColStart(block) + 2
                If pPuzzle(row, col) Is cell Then Continue For
                If pPuzzle(row, col).Possible.IndexOf(numChar) >= 0 Then
                    Return True
                End If
            Next
        Next

        Return False

    End Function

    ''' <summary>
    ''' Same check along the cell's row.
    ''' </summary>
    Private Function PossibleInRow( _
     ByVal cell As SudCell, _
     ByVal numChar As Char) As Boolean

        Dim col As Short
        Dim row As Short = cell.Row

        For col = 1 To 9
            If pPuzzle(row, col) Is cell Then Continue For
            If pPuzzle(row, col).Possible.IndexOf(numChar) >= 0 Then
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Same check down the cell's column.
    ''' </summary>
    Private Function PossibleInCol( _
     ByVal cell As SudCell, _
     ByVal numChar As Char) As Boolean

        Dim row As Short
        Dim col As Short = cell.Col

        For row = 1 To 9
            If pPuzzle(row, col) Is cell Then Continue For
            If pPuzzle(row, col).Possible.IndexOf(numChar) >= 0 Then
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Reports whether any cell of the block holds the value; with no match the function ends
    ''' without a Return and yields False, the Boolean default.
    ''' </summary>
    Private Function InBlock( _
     ByVal block As Short, _
     ByVal number As Short) As Boolean

        Dim row, col As Short


        For row = blockRowStart(block) To _
         blockRowStart(block) + 2
            For col = blockColStart(block) To _
             blockColStart(block) + 2
                If pPuzzle(row, col).Value = number Then Return True
            Next
        Next

    End Function

    ''' <summary>
    ''' Same for a row; no match falls through to False.
    ''' </summary>
    Private Function InRow( _
     ByVal row As Short, _
     ByVal number As Short) As Boolean

        Dim col As Short

        For col = 1 To 9
            If pPuzzle(row, col).Value = number Then Return True
        Next

    End Function

    ''' <summary>
    ''' Same for a column; no match falls through to False.
    ''' </summary>
    Private Function InCol( _
     ByVal col As Short, _
     ByVal number As Short) As Boolean

        Dim row As Short

        For row = 1 To 9
            If pPuzzle(row, col).Value = number Then Return True
        Next

    End Function

    ''' <summary>
    ''' Counts filled cells in a block, 0 to 9.
    ''' </summary>
    Private Function KnownInBlock( _
     ByVal block As Short) As Short

        Dim col, num, row As Short

        For row = blockRowStart(block) To blockRowStart(block) + 2
            For col = blockColStart(block) To blockColStart(block) + 2
                If pPuzzle(row, col).Value > 0 Then
                    num += 1
                End If
            Next
        Next

        Return num

    End Function

    Private Function FixedInBlock( _
     ByVal block As Short) As Short

        Dim col, num, row As Short

        For row = blockRowStart(block) To blockRowStart(block) + 2
            For col = blockColStart(block) To blockColStart(block) + 2
                If pPuzzle(row, col).Fixed Then
                    num += 1
                End If
            Next
        Next

        Return num


    End Function

    ''' <summary>
    ''' Block with the fewest filled cells; ties go to the lowest-numbered block, since only a
    ''' strictly smaller count replaces the choice.
    ''' </summary>
    Private Function LeastPopulatedBlock() As Short

        Dim block As Short
        Dim num As Short
        Dim fewest As Short = 10

        Dim least As Short
        For block = 1 To 9
            num = KnownInBlock(block)
            If num < fewest Then
                least = block
                fewest = num
            End If
        Next

        Return least

    End Function

    ''' <summary>
    ''' Block with the most filled cells, lowest number on ties; 0 when every block is empty.
    ''' </summary>
    Private Function MostPopulatedBlock() As Short

        Dim block As Short
        Dim num As Short
        Dim most As Short = 0

        Dim big As Short
        For block = 1 To 9
            num = KnownInBlock(block)
            If num > most Then
                big = block
                most = num
            End If
        Next

        Return big

    End Function

    ''' <summary>
    ''' Block with the fewest givens, lowest number on ties; 0 when every block is fully fixed.
    ''' </summary>
    Private Function LeastFixedBlock() As Short

        Dim block As Short
        Dim num As Short
        Dim fewest As Short = 9

        Dim least As Short
        For block = 1 To 9
            num = FixedInBlock(block)
            If num < fewest Then
                least = block
                fewest = num
            End If
        Next

        If fewest = 9 Then least = 0

        Return least

    End Function


    ''' <summary>
    ''' Cell of the block whose answer is the number, or Nothing when none matches.
    ''' </summary>
    Private Function FindNumberInBlock( _
     ByVal number As Short, _
     ByVal block As Short) As SudCell

        Dim col, row As Short

        For row = blockRowStart(block) To blockRowStart(block) + 2
            For col = blockColStart(block) To blockColStart(block) + 2
                If pPuzzle(row, col).Ans = number Then
                    Return pPuzzle(row, col)
                End If
            Next
        Next


    End Function

    ''' <summary>
    ''' Next(0, 2) yields 0 or 1, so only the four cells in the block's top-left corner are drawn;
    ''' the first unfixed one is marked fixed without setting its value, and the loop gives up after
    ''' 100 draws.
    ''' </summary>
    Private Sub FixCellInBlock( _
     ByVal block As Short)

        Dim cnt As Short

        Do
            Dim col, row As Short
            row = blockRowStart(block) + rnd.Next(0, 2)
            col = blockColStart(block) + rnd.Next(0, 2)
            If Not pPuzzle(row, col).Fixed Then
                pPuzzle(row, col).Fixed = True
                Exit Do
            End If
            cnt += 1
        Loop While cnt < 100

    End Sub


    ''' <summary>
    ''' Cell in the row whose answer is the number, or Nothing.
    ''' </summary>
    Private Function CellWithNumberInRow( _
     ByVal row As Short, _
     ByVal number As Short) As SudCell

        Dim col As Short

        For col = 1 To 9
            If pPuzzle(row, col).Ans = number Then
                Return pPuzzle(row, col)
            End If
        Next

    End Function


    ''' <summary>
    ''' Cell in the column whose answer is the number, or Nothing.
    ''' </summary>
    Private Function CellWithNumberInCol( _
     ByVal col As Short, _
     ByVal number As Short) As SudCell

        Dim row As Short

        For row = 1 To 9
            If pPuzzle(row, col).Ans = number Then
                Return pPuzzle(row, col)
            End If
        Next

    End Function


    ''' <summary>
    ''' Cell in the block whose answer is the number, or Nothing.
    ''' </summary>
    Private Function CellWithNumberInBlock( _
     ByVal block As Short, _
     ByVal number As Short) As SudCell

        Dim col, row As Short

        For row = blockRowStart(block) To blockRowStart(block) + 2
            For col = blockColStart(block) To blockColStart(block) + 2
                If pPuzzle(row, col).Ans = number Then
                    Return pPuzzle(row, col)
                End If
            Next
        Next

    End Function

    ''' <summary>
    ''' First cell, row by row, with the longest candidate string; Nothing when every string is
    ''' empty, which makes DetermineFixedCells fall back to a random cell.
    ''' </summary>
    Private Function CellWithMostPossibilities() As SudCell

        Dim col As Short
        Dim maxLen As Short = 0
        Dim cell As SudCell
        Dim bigCell As SudCell

        For row As Short = 1 To 9
            For col = 1 To 9
                cell = pPuzzle(row, col)
                If cell.Possible.Length > maxLen Then
                    maxLen = CType(cell.Possible.Length, Short)
                    bigCell = cell
                End If
            Next
        Next

        Return bigCell

    End Function


    ''' <summary>
    ''' Among the block's empty cells, the first with the shortest candidate string; Nothing when
    ''' the block is full. An empty cell with no candidates wins at length 0 and leaves
    ''' SolveWithGuess nothing to try.
    ''' </summary>
    Private Function CellWithLeastPossibilities( _
     ByVal block As Short) As SudCell

        Dim col As Short
        Dim cell As SudCell
        Dim smallCell As SudCell
        Dim minLen As Short = 10

        For row As Short = blockRowStart(block) To _
         blockRowStart(block) + 2
            For col = blockColStart(block) To _
             blockColStart(block) + 2
                cell = pPuzzle(row, col)
                If cell.Value = 0 Then
                    If cell.Possible.Length < minLen Then
                        minLen = CType(cell.Possible.Length, Short)
                        smallCell = cell
                    End If
                End If
            Next
        Next

        Return smallCell

    End Function


    ''' <summary>
    ''' First cell, row by row, with exactly one candidate, or Nothing.
    ''' </summary>
    Private Function CellWithOnePossib() As SudCell

        Dim col As Short
        Dim cell As SudCell

        For row As Short = 1 To 9
            For col = 1 To 9
                cell = pPuzzle(row, col)
                If cell.Possible.Length = 1 Then
                    Return cell
                End If
            Next
        Next

    End Function

    ''' <summary>
    ''' Looks for a block with seven filled cells whose two empty cells list the same two
    ''' candidates, so deduction cannot tell which digit goes where. sol becomes the digit that is
    ''' not the second cell's answer, and the cell in that second cell's column whose answer is sol
    ''' is returned, or in its row if none; fixing it rules sol out for the second cell. When Ans is
    ''' a complete grid, the column always holds sol. Nothing when no block matches.
    ''' </summary>
    Private Function MultipleSolutionFix() As SudCell

        Dim block As Short = 1
        Dim col As Short
        Dim culprit As SudCell
        Dim pos As String
        Dim sol As Short

        Do
            sol = 0
            If KnownInBlock(block) = 7 Then
                pos = ""
                For row As Short = blockRowStart(block) To _
                 blockRowStart(block) + 2
                    For col = blockColStart(block) To _
                     blockColStart(block) + 2
                        If pPuzzle(row, col).Value = 0 Then
                            If pos = "" Then
                                pos = pPuzzle(row, col).Possible
                            Else
                                If pPuzzle(row, col).Possible = pos Then
                                    sol = CType(pos.Substring(0, 1), Short)
                                    If pPuzzle(row, col).Ans = sol Then
                                        sol = CType(pos.Substring(1, 1), Short)
                                    End If
                                    culprit = CellWithNumberInCol(col, sol)
                                    If culprit Is Nothing Then
                                        culprit = CellWithNumberInRow(row, sol)
                                    End If
                                    Return culprit
                                End If
                            End If
                        End If
                    Next
                Next
            End If
            block += 1
        Loop While block <= 9

        Return Nothing

    End Function

    ''' <summary>
    ''' Keeps drawing until it lands on a cell that is not fixed. Rows and columns are drawn from 1
    ''' to 9.
    ''' </summary>
    Private Function RandomUnfixedCell() As SudCell

        Dim cell As SudCell
        Dim col, row As Short

        Do
            row = CType(rnd.Next(1, 10), Short)
            col = CType(rnd.Next(1, 10), Short)
            cell = pPuzzle(row, col)
        Loop While cell.Fixed

        Return cell

    End Function

    ''' <summary>
    ''' Fixes the cell and its partner rotated 180 degrees about the center, at row 10 - r and
    ''' column 10 - c; both show their answers and lose their candidates. (2,3) pairs with (8,7),
    ''' and (5,5) pairs with itself.
    ''' </summary>
    Private Sub FixCellPair( _
     ByVal cell As SudCell)

        cell.Fixed = True
        cell.Value = cell.Ans
        cell.Possible = ""
        With pPuzzle(10 - cell.Row, 10 - cell.Col)
            .Fixed = True
            .Value = .Ans
            .Possible = ""
        End With

    End Sub

    ''' <summary>
    ''' Reverses FixCellPair on both cells, leaving their candidate strings as they were.
    ''' </summary>
    Private Sub UnFixCellPair( _
     ByVal cell As SudCell)

        cell.Fixed = False
        cell.Value = 0
        With pPuzzle(10 - cell.Row, 10 - cell.Col)
            .Fixed = False
            .Value = 0
        End With


    End Sub

    ''' <summary>
    ''' Single-cell form of FixCellPair, used when symmetry is off.
    ''' </summary>
    Private Sub FixCell(ByVal cell As SudCell)

        cell.Fixed = True
        cell.Value = cell.Ans
        cell.Possible = ""

    End Sub

    Private Sub UnFixCell(ByVal cell As SudCell)

        cell.Fixed = False
        cell.Value = 0

    End Sub

    ''' <summary>
    ''' Copies answer, value, fixed flag and candidates of every cell into pBackup, creating the
    ''' backup cells on first use; row, column and block are not copied because they never change.
    ''' </summary>
    Private Sub BackupPuzzle()

        Dim col As Short
        Dim init As Boolean

        init = pBackup(1, 1) Is Nothing

        For row As Short = 1 To 9
            For col = 1 To 9
                If init Then pBackup(row, col) = New SudCell()
                With pBackup(row, col)
                    .Ans = pPuzzle(row, col).Ans
                    .Value = pPuzzle(row, col).Value
                    .Fixed = pPuzzle(row, col).Fixed
                    .Possible = pPuzzle(row, col).Possible
                End With
            Next
        Next

    End Sub

    ''' <summary>
    ''' Copies the backup into the existing cell objects rather than swapping objects, so references
    ''' held by callers, such as the guessed cell in SolveWithGuess, stay on the board.
    ''' </summary>
    Private Sub RestorePuzzle()

        Dim col As Short

        For row As Short = 1 To 9
            For col = 1 To 9
                With pPuzzle(row, col)
                    .Ans = pBackup(row, col).Ans
                    .Value = pBackup(row, col).Value
                    .Fixed = pBackup(row, col).Fixed
                    .Possible = pBackup(row, col).Possible
                End With
            Next
        Next

    End Sub

    ''' <summary>
    ''' Puts back only candidate strings, leaving values and fixed flags alone; it needs a
    ''' BackupPuzzle taken before the candidates changed.
    ''' </summary>
    Private Sub RestorePossibles()

        Dim col As Short

        For row As Short = 1 To 9
            For col = 1 To 9
                With pPuzzle(row, col)
                    .Possible = pBackup(row, col).Possible
                End With
            Next
        Next

    End Sub

    ''' <summary>
    ''' Text of the element reached by a slash-separated path of child names below BaseNode, or an
    ''' empty string when the base is Nothing or the path leads nowhere.
    ''' </summary>
    Public Function GetNodeText( _
     ByVal BaseNode As Xml.XmlElement, _
     ByVal path As String) As String

        Dim ele As Xml.XmlElement
        Dim s As String = ""

        If BaseNode Is Nothing Then Return s

        ele = CType(SelectSingleNode(BaseNode, path), Xml.XmlElement)
        If ele Is Nothing Then Return s

        s = ele.InnerText
        Return s

    End Function

    ''' <summary>
    ''' Walks the path one name at a time, taking the first child whose name matches exactly at each
    ''' level, and returns Nothing as soon as a name has no match. For "Info/number" it takes the
    ''' root's first Info child, then that element's first number child.
    ''' </summary>
    Private Function SelectSingleNode( _
    ByVal BaseNode As Xml.XmlNode, _
    ByVal path As String) As Xml.XmlNode

        Dim cont As Boolean
        Dim cnt As Short
        Dim node As Xml.XmlNode = BaseNode
        Dim nodes() As String
        Dim nChild As Xml.XmlNode
        Dim nIndex As Short

        nodes = path.Split("/"c)
        cnt = CType(nodes.GetUpperBound(0), Short)
        If path.EndsWith("/") Then cnt -= 1
        For nIndex = 0 To nodes.GetUpperBound(0)
            cont = False
            For Each nChild In node.ChildNodes
                If nChild.Name = nodes(nIndex) Then
                    node = nChild
                    cont = True
                    Exit For
                End If
            Next
            If Not cont Then Exit For
        Next nIndex

        If cont Then Return node
        Return Nothing

    End Function

End Class

End Namespace
