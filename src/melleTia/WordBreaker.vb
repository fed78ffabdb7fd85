Imports System
Imports System.Windows.Documents

Public Class WordBreaker
    ''' <summary>
    ''' Get a TextRange covering the entire word containing or adjacent to
    ''' position. If position is between two words, the word after
    ''' position will be returned. If position contains no words, null is
    ''' returned.
    ''' </summary>
    Public Shared Function GetWordRange(position As TextPointer) As TextRange
        ' Stays Nothing when either boundary search runs off the document.
        Dim wordRange As TextRange = Nothing

        Dim wordStartPosition As TextPointer = Nothing
        Dim wordEndPosition As TextPointer = Nothing

        ' If position is in the middle of a word or between two words
        ' (whitespace or punctuation), choose the word after the position.
        wordEndPosition = GetPositionAtWordBoundary(position, LogicalDirection.Forward)

        ' Find the start of the word.
        If wordEndPosition IsNot Nothing Then
            ' Searching back from the end found, rather than from position, keeps the range to
            ' that single word.
            wordStartPosition = GetPositionAtWordBoundary(wordEndPosition, LogicalDirection.Backward)
        End If

        ' Word range may be null if position is not in or adjacent to any words:
        If wordStartPosition IsNot Nothing AndAlso wordEndPosition IsNot Nothing Then
            wordRange = New TextRange(wordStartPosition, wordEndPosition)
        End If

        Return wordRange
    End Function

    ''' <summary>
    ''' Get a text position at either the beginning or end of the word.
    ''' </summary>
    ''' <param name="position">The position within the word.</param>
    ''' <param name="wordBreakDirection">
    ''' LogicalDirection.Backward finds the beginning of the word.
    ''' LogicalDirection.Forward finds the end of the word.
    ''' </param>
    Private Shared Function GetPositionAtWordBoundary(position As TextPointer, wordBreakDirection As LogicalDirection) As TextPointer
        If Not position.IsAtInsertionPosition Then
            ' Get the closest insertion position in the requested direction so
            ' that GetPositionAtNextInsertionPosition won't skip a word if position
            ' is already at a word boundary.
            position = position.GetInsertionPosition(wordBreakDirection)
        End If

        ' Move by insertion positions until we hit a word boundary.
        Dim wordBreakPosition As TextPointer = position
        ' GetNextInsertionPosition returns Nothing at the document edge, which ends the loop and
        ' is returned.
        While wordBreakPosition IsNot Nothing AndAlso Not IsPositionNextToWordBreak(wordBreakPosition, wordBreakDirection)
            wordBreakPosition = wordBreakPosition.GetNextInsertionPosition(wordBreakDirection)
        End While

        Return wordBreakPosition
    End Function

    ''' <summary>
    ''' Check whether position is at a word boundary. Assumes position is at an insertion position.
    ''' If wordBreakDirection is Backward, we are checking if position is at the start of a word.
    ''' If wordBreakDirection is Forward we are check if the position is at the end of a word.
    ''' <param name="position">The position to test. The search starts in the forward direction.</param>
    ''' <param name="wordBreakDirection">LogicalDirection.Backward if searching for
    ''' the beginning of a word, or LogicalDirection.Forward if searching for
    ''' the end of a word.</param>
    ''' </summary>
    Private Shared Function IsPositionNextToWordBreak(position As TextPointer, wordBreakDirection As LogicalDirection) As Boolean
        Dim isAtWordBreak As Boolean = False

        ' At an element edge, step to the nearest insertion position so the text beyond it can be
        ' read.
        If position.GetPointerContext(wordBreakDirection) <> TextPointerContext.Text Then
            position = position.GetInsertionPosition(wordBreakDirection)
        End If


        If position.GetPointerContext(wordBreakDirection) = TextPointerContext.Text Then
            ' Consider space to be a word break.
            Dim oppositeDirection As LogicalDirection = If(wordBreakDirection = LogicalDirection.Forward, LogicalDirection.Backward, LogicalDirection.Forward)

            ' One-character buffers, so only the character on each side of position is compared.
            Dim charHere As Char() = New Char(0) {}
            Dim charNext As Char() = New Char(0) {}

            position.GetTextInRun(wordBreakDirection, charHere, 0, 1)
            ' With no text behind position, the buffer keeps its default character, which is not a
            ' space, so a space ahead still counts as a break.
            position.GetTextInRun(oppositeDirection, charNext, 0, 1)

            ' Only the space character separates words; tabs, line breaks and punctuation do not.
            If charHere(0) = " "c AndAlso charNext(0) <> " "c Then
                isAtWordBreak = True
            End If
        Else
            ' Anything other than text in the search direction, such as an element edge or the
            ' document end, ends the word.
            isAtWordBreak = True
        End If

        Return isAtWordBreak
    End Function
End Class
