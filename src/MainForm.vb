''' <summary>
''' Turns a CSV card list into a text file of card entries grouped under colour and type headings.
''' When the form loads, loadGlobalList reads allcards.csv from the program folder into arCards,
''' pairing each name with a numeric type code; findCardType searches that table, so it must be
''' filled first. CmdLoadClick passes the chosen path to loadArray. loadArray reads each row, looks
''' up the type, cleans the name with scrubCardName and appends a formatted line to one of nine
''' buckets, then writes the buckets to a file beside the input.
''' </summary>
Public Class MainForm
	''' <summary>
	''' Lookup table: first index 0 holds the card name and 1 the type code as text; the second
	''' index is the row.
	''' </summary>
	Dim arCards As String (,)

	Public Sub New()
		Me.InitializeComponent()
	End Sub

	Public Sub CmdLoadClick(sender As Object, e As EventArgs)
		Dim fd As OpenFileDialog = New OpenFileDialog()
		fd.Filter = "(*.csv)|*.csv"
		fd.ShowDialog()

		If fd.FileName <> "" Then
			Dim returnCode As Integer
			returnCode = loadArray(fd.FileName)
			If returnCode <> -1 Then
				txtFileName.Text = "Finished: " & System.IO.Path.ChangeExtension(fd.FileName, Nothing) & "_output.txt"
			End If
		Else
			txtFileName.Text = ""
		End If
		
	End Sub
	
	''' <summary>
	''' Returns 1 after writing the output file, or -1 if the input cannot be opened, in which case
	''' the error text is already shown.
	''' </summary>
	Public Function loadArray(pathToFile As String) As Integer
		Dim sr As System.IO.StreamReader
		Dim sw as System.IO.StreamWriter

        ' Output path is the input path without its extension plus "_output.txt", so
        ' C:\lists\deck.csv gives C:\lists\deck_output.txt.
        sw = New System.IO.StreamWriter(System.IO.Path.ChangeExtension(pathToFile, Nothing) & "_output.txt")
		
		Try
			sr = New System.IO.StreamReader(pathToFile, System.Text.Encoding.UTF7)
		Catch ex As Exception
			sw.Close()
			MessageBox.Show(pathToFile & " is locked, do you have it open?")
            txtFileName.Text = "Error loading file"
            Return -1
        End Try

		Dim line As String
		Dim arLines() As String
		Dim delimiter As String
		Dim cardName As String
		Dim cardType As Integer

        Dim sWhite As String
        Dim sBlue As String
        Dim sBlack As String
        Dim sRed As String
        Dim sGreen As String
        Dim sLand As String
        Dim sArtifact As String
        Dim sGold As String
        Dim sHybrid As String

		Try
		While (sr.EndOfStream = False)
			line = sr.ReadLine
			' Rows containing "(" lose their last 10 characters before splitting.
			If line.Contains("(") Then
				line = line.Substring(0, line.Length - 10)
				line.Trim()
			End If

			' A quote means the name field is quoted and may hold commas. Splitting on comma-quote
			' turns 4,"Name, X" into "4" and Name, X" with a trailing quote, which is then
			' dropped. Column 0 becomes the line's prefix.
			If line.Contains("""") Then
				delimiter = ",""" 
				arLines = Split(line, delimiter)
				cardName = arLines(1).Substring(0,arLines(1).Length -1)
			Else
				delimiter = "," 
				arLines = Split(line, delimiter)
				cardName = arLines(1)
			End If
			
			' The lookup uses the name before scrubbing, so it must match allcards.csv exactly.
			cardType = findCardType(cardName)
			cardName = scrubCardName(cardName)
			
			' Checked wraps the name in [C]...[/C]. Unchecked wraps it in a [URL=...] tag whose
			' query has spaces as %20. Codes 1 to 9 pick a bucket, and any other code adds
			' nothing.
			If chkWotC.Checked = True Then
				Select Case cardType
					Case 1
                        sWhite = sWhite & arLines(0) & " [C]" & cardName & "[/C]" & vbNewLine
					Case 2
                        sBlue = sBlue & arLines(0) & " [C]" & cardName & "[/C]" & vbNewLine
					Case 3
                        sBlack = sBlack & arLines(0) & " [C]" & cardName & "[/C]" & vbNewLine
					Case 4
                        sRed = sRed & arLines(0) & " [C]" & cardName & "[/C]" & vbNewLine
					Case 5
                        sGreen = sGreen & arLines(0) & " [C]" & cardName & "[/C]" & vbNewLine
					Case 6
                        sLand = sLand & arLines(0) & " [C]" & cardName & "[/C]" & vbNewLine
					Case 7
                        sArtifact = sArtifact & arLines(0) & " [C]" & cardName & "[/C]" & vbNewLine
					Case 8
                        sGold = sGold & arLines(0) & " [C]" & cardName & "[/C]" & vbNewLine
					Case 9
                        sHybrid = sHybrid & arLines(0) & " [C]" & cardName & "[/C]" & vbNewLine
					Case - 1
				End Select
			Else
				Select Case cardType
					Case 1
                        sWhite = sWhite & arLines(0) & " [URL=http://ww2.wizards.com/gatherer/CardDetails.aspx?&name=" & cardName.Replace(" ", "%20") & "]" & cardName & "[/URL]" & vbNewLine
					Case 2
                        sBlue = sBlue & arLines(0) & " [URL=http://ww2.wizards.com/gatherer/CardDetails.aspx?&name=" & cardName.Replace(" ", "%20") & "]" & cardName & "[/URL]" & vbNewLine
					Case 3
                        sBlack = sBlack & arLines(0) & " [URL=http://ww2.wizards.com/gatherer/CardDetails.aspx?&name=" & cardName.Replace(" ", "%20") & "]" & cardName & "[/URL]" & vbNewLine
					Case 4
                        sRed = sRed & arLines(0) & " [URL=http://ww2.wizards.com/gatherer/CardDetails.aspx?&name=" & cardName.Replace(" ", "%20") & "]" & cardName & "[/URL]" & vbNewLine
					Case 5
                        sGreen = sGreen & arLines(0) & " [URL=http://ww2.wizards.com/gatherer/CardDetails.aspx?&name=" & cardName.Replace(" ", "%20") & "]" & cardName & "[/URL]" & vbNewLine
					Case 6
                        sLand = sLand & arLines(0) & " [URL=http://ww2.wizards.com/gatherer/CardDetails.aspx?&name=" & cardName.Replace(" ", "%20") & "]" & cardName & "[/URL]" & vbNewLine
					Case 7
                        sArtifact = sArtifact & arLines(0) & " [URL=http://ww2.wizards.com/gatherer/CardDetails.aspx?&name=" & cardName.Replace(" ", "%20") & "]" & cardName & "[/URL]" & vbNewLine
					Case 8
                        sGold = sGold & arLines(0) & " [URL=http://ww2.wizards.com/gatherer/CardDetails.aspx?&name=" & cardName.Replace(" ", "%20") & "]" & cardName & "[/URL]" & vbNewLine
					Case 9
                        sHybrid = sHybrid & arLines(0) & " [URL=http://ww2.wizards.com/gatherer/CardDetails.aspx?&name=" & cardName.Replace(" ", "%20") & "]" & cardName & "[/URL]" & vbNewLine
					Case - 1
				End Select
			End If
		End While


        ' Sections are written in fixed order, each as a heading, its lines and a blank line. An
        ' empty bucket gives just the heading.
        sw.Write("White:" & vbNewLine)
        sw.Write(sWhite)
        sw.Write(vbNewLine)
        sw.Write("Blue:" & vbNewLine)
        sw.Write(sBlue)
        sw.Write(vbNewLine)
        sw.Write("Black:" & vbNewLine)
        sw.Write(sBlack)
        sw.Write(vbNewLine)
        sw.Write("Red:" & vbNewLine)
        sw.Write(sRed)
        sw.Write(vbNewLine)
        sw.Write("Green:" & vbNewLine)
        sw.Write(sGreen)
        sw.Write(vbNewLine)
        sw.Write("Lands:" & vbNewLine)
        sw.Write(sLand)
        sw.Write(vbNewLine)
        sw.Write("Artifacts:" & vbNewLine)
        sw.Write(sArtifact)
        sw.Write(vbNewLine)
        sw.Write("Gold:" & vbNewLine)
        sw.Write(sGold)
        sw.Write(vbNewLine)
        sw.Write("Hybrid:" & vbNewLine)
        sw.Write(sHybrid)
        sw.Write(vbNewLine)
        sw.Write("Created by Cardsmith's export enhancer, see: http://www.deckarticles.example/ArticleDisplay.asp?AID=383 for more information")
        
		Finally
		' Both streams close even when a row fails to parse. The exception still reaches the
		' caller because there is no Catch.
		sr.Close()
        sw.Close()
		End Try

		Return 1
	End Function


    Private Sub loadGlobalList()
		Dim sr As System.IO.StreamReader
		sr = New System.IO.StreamReader(AppDomain.CurrentDomain.BaseDirectory & "allcards.csv", System.Text.Encoding.UTF7)
				
		Dim line As String
		Dim arLines() As String
		Dim delimiter As String
		Dim counter As Integer
		
		counter = 0
		

		While (sr.EndOfStream = False)
			' ReDim Preserve can only grow the last dimension, which is why rows run along the
			' second index.
			ReDim Preserve arCards(2, counter)
			line = sr.ReadLine

			If line.Contains("""") Then
				' Here the name comes first. "Name, X",3 splits on quote-comma into "Name, X and
				' 3, and Substring(1) drops the leading quote.
				delimiter = ""","
				arLines = Split(line, delimiter)
				arCards(0, counter) = arLines(0).Substring(1)
				arCards(1, counter) = arLines(1)
			Else
				delimiter = "," 
				arLines = Split(line, delimiter)
				arCards(0, counter) = arLines(0)
				arCards(1, counter) = arLines(1)
			End If
			counter = counter + 1

		End While
		sr.Close()
		
    End Sub
	
	''' <summary>
	''' Returns the code of the first row whose name matches exactly. A header row containing "Card
	''' Name" gives -1, and no match gives 0, which no bucket accepts.
	''' </summary>
	Private Function findCardType(ByVal cardName As String) As Integer
		Dim thisRow As Integer
		
        If cardName.Contains("Card Name") = False Then
            For thisRow = 0 To (arCards.GetUpperBound(1))
                If cardName = arCards(0, thisRow) Then
                    findCardType = CInt(arCards(1, thisRow))
                    Exit For
                End If
            Next
        Else
            Return -1
        End If
    End Function
	
	''' <summary>
	''' Swaps a few accented letters for plain ones and turns "/" into " // ", so Fire/Ice becomes
	''' Fire // Ice. This changes only the name that is shown.
	''' </summary>
	Private Function scrubCardName(ByVal cardName As String) As String
		
		If cardName.Contains("ö") Then
			cardName = cardName.Replace("ö", "o")
		End If
		
		If cardName.Contains("Æ") Then
			cardName = cardName.Replace("Æ", "Ae")
		End If
		
		If cardName.Contains("û") Then
			cardName = cardName.Replace("û", "u")
		End If
		
		If cardName.Contains("/") Then
			cardName = cardName.Replace("/", " // ")
		End If
		
		Return cardName
	End Function

	''' <summary>
	''' Fills arCards once, before any file can be chosen.
	''' </summary>
	Public Sub MainFormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs)
		loadGlobalList
	End Sub
End Class
