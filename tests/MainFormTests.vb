''' <summary>
''' Runs MainForm through its deck-to-post conversion. The constructor gives each test a new random
''' temp folder and a loaded form, and Dispose removes both. Decks are written as CSV files in that
''' folder, and each output is read back from the file beside the deck, named with "_output.txt" in
''' place of ".csv". Tests that go through the load command block on a modal file dialog, so
''' AnswerDialog must be started before that call. Post skips the dialog by calling loadArray
''' directly and requires it to return 1.
''' </summary>
Public Class MainFormTests
	Implements IDisposable

	Private ReadOnly folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
	Private ReadOnly form As New MainForm()

	Public Sub New()
		IO.Directory.CreateDirectory(folder)
		' The form is never shown, so its load handler is called by hand before any test reads
		' form.Controls.
		form.MainFormLoad(form, EventArgs.Empty)
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		form.Dispose()
		' The recursive delete also removes the deck and its output file.
		' LockedDeckShowsMessageAndError releases its lock inside the test, before this runs.
		IO.Directory.Delete(folder, True)
	End Sub

	' Decks are exported in Latin-1, which the form reads back through Encoding.UTF7.
	Private Function WriteDeck(ParamArray lines() As String) As String
		Dim deck As String = IO.Path.Combine(folder, "deck.csv")
		IO.File.WriteAllLines(deck, lines, Text.Encoding.GetEncoding(28591))
		Return deck
	End Function

	Private Function Post(wizardsBoard As Boolean, ParamArray lines() As String) As String
		' The tests show that ticked gives [C] tags and unticked gives gatherer links.
		CType(form.Controls("chkWotC"), CheckBox).Checked = wizardsBoard
		Dim deck As String = WriteDeck(lines)
		Assert.Equal(1, form.loadArray(deck))
		Return IO.File.ReadAllText(deck.Replace(".csv", "_output.txt"))
	End Function

	' Answers the next modal dialog, once its loop runs: enters fileName and presses its accept button, or closes it.
	' The returned timer stops when it has answered.
	Private Function AnswerDialog(fileName As String) As Timer
		Dim timer As New Timer With {.Interval = 500}
		' The tick runs only once the dialog's modal loop pumps messages. Stopping the timer first
		' keeps a later tick from acting on another window.
		AddHandler timer.Tick, Sub()
			timer.Stop()
			' MainForm is never shown, so the first open form is taken to be the dialog.
			Dim dialog As Form = Application.OpenForms(0)
			If fileName Is Nothing Then
				dialog.Close()
			Else
				' The focused control is where the file name is typed.
				dialog.ActiveControl.Text = fileName
				dialog.AcceptButton.PerformClick()
			End If
		End Sub
		timer.Start()
		Return timer
	End Function

	''' <summary>
	''' Every post has all nine headings in this fixed order, each followed by its lines. An empty
	''' section leaves only a blank line under its heading.
	''' </summary>
	Private Shared Function Expected(white As String, blue As String, black As String, red As String, green As String, lands As String, artifacts As String, gold As String, hybrid As String) As String
		Return "White:" & vbCrLf & white & vbCrLf & "Blue:" & vbCrLf & blue & vbCrLf & "Black:" & vbCrLf & black & vbCrLf &
			"Red:" & vbCrLf & red & vbCrLf & "Green:" & vbCrLf & green & vbCrLf & "Lands:" & vbCrLf & lands & vbCrLf &
			"Artifacts:" & vbCrLf & artifacts & vbCrLf & "Gold:" & vbCrLf & gold & vbCrLf & "Hybrid:" & vbCrLf & hybrid & vbCrLf &
			"Created by Cardsmith's export enhancer, see: http://www.deckarticles.example/ArticleDisplay.asp?AID=383 for more information"
	End Function

	<Fact>
	Public Sub ProcessFileWritesWizardsBoardPostUnderHeadings()
		Dim deck As String = WriteDeck("Quantity,Card Name", "4,Swords to Plowshares", "2,Counterspell", "4,Dark Ritual", "4,Lightning Bolt",
			"3,Tarmogoyf", "8,Island", "1,Sol Ring", "2,Lightning Helix", "3,Kitchen Finks", "1,Brainstorm")
		AnswerDialog(deck)
		form.CmdLoadClick(form, EventArgs.Empty)

		Dim output As String = deck.Replace(".csv", "_output.txt")
		Assert.Equal("Finished: " & output, form.Controls("txtFileName").Text)
		' Brainstorm follows Counterspell under Blue, so cards keep their deck order within a
		' heading.
		Assert.Equal(Expected("4 [C]Swords to Plowshares[/C]" & vbCrLf, "2 [C]Counterspell[/C]" & vbCrLf & "1 [C]Brainstorm[/C]" & vbCrLf,
			"4 [C]Dark Ritual[/C]" & vbCrLf, "4 [C]Lightning Bolt[/C]" & vbCrLf, "3 [C]Tarmogoyf[/C]" & vbCrLf, "8 [C]Island[/C]" & vbCrLf,
			"1 [C]Sol Ring[/C]" & vbCrLf, "2 [C]Lightning Helix[/C]" & vbCrLf, "3 [C]Kitchen Finks[/C]" & vbCrLf), IO.File.ReadAllText(output))
	End Sub

	<Fact>
	Public Sub ProcessFileWithUpperCaseExtensionKeepsTheDeckAndWritesBesideIt()
		Dim deck As String = IO.Path.Combine(folder, "DECK.CSV")
		IO.File.Move(WriteDeck("Quantity,Card Name", "1,Sol Ring"), deck)
		AnswerDialog(deck)
		form.CmdLoadClick(form, EventArgs.Empty)

		Dim output As String = IO.Path.Combine(folder, "DECK_output.txt")
		Assert.Equal("Finished: " & output, form.Controls("txtFileName").Text)
		' The deck itself is left unchanged, and the output name keeps the upper-case base "DECK".
		Assert.Equal({"Quantity,Card Name", "1,Sol Ring"}, IO.File.ReadAllLines(deck))
		Assert.Contains("1 [C]Sol Ring[/C]", IO.File.ReadAllText(output))
	End Sub

	<Fact>
	Public Sub ProcessFileUntickedWritesLinksWithSpacesEncoded()
		Dim output As String = Post(False, "Quantity,Card Name", "4,Lightning Bolt", "1,Sol Ring", "20,Forest")
		Const link As String = " [URL=http://ww2.wizards.com/gatherer/CardDetails.aspx?&name="
		' Spaces in the link's name parameter become %20, while the shown name keeps them.
		Assert.Equal(Expected("", "", "", "4" & link & "Lightning%20Bolt]Lightning Bolt[/URL]" & vbCrLf, "",
			"20" & link & "Forest]Forest[/URL]" & vbCrLf, "1" & link & "Sol%20Ring]Sol Ring[/URL]" & vbCrLf, "", ""), output)
	End Sub

	<Fact>
	Public Sub HeaderRowAndUnknownCardsAreSkippedAndEveryHeadingStays()
		' The header row and the unknown card both produce nothing, yet all nine headings are
		' still written.
		Assert.Equal(Expected("", "", "", "", "", "", "", "", ""), Post(True, "Quantity,Card Name", "2,Not A Card"))
	End Sub

	''' <summary>
	''' Extra fields are dropped, a quoted comma stays in the name, accented letters are folded, and
	''' a slash becomes " // ".
	''' </summary>
	<Theory>
	<InlineData("3,Plains,(Premium)", "3 [C]Plains[/C]")>
	<InlineData("1,""Jace, the Mind Sculptor""", "1 [C]Jace, the Mind Sculptor[/C]")>
	<InlineData("4,Jötun Grunt", "4 [C]Jotun Grunt[/C]")>
	<InlineData("1,Æther Vial", "1 [C]Aether Vial[/C]")>
	<InlineData("2,Lim-Dûl's Vault", "2 [C]Lim-Dul's Vault[/C]")>
	<InlineData("1,Fire/Ice", "1 [C]Fire // Ice[/C]")>
	Public Sub DeckLineIsLookedUpAsExportedThenWrittenScrubbed(deckLine As String, written As String)
		Assert.Contains(vbCrLf & written & vbCrLf, Post(True, "Quantity,Card Name", deckLine))
	End Sub

	<Fact>
	Public Sub CancelledDialogClearsTheTextBox()
		form.Controls("txtFileName").Text = "Finished: old.txt"
		AnswerDialog(Nothing)
		form.CmdLoadClick(form, EventArgs.Empty)
		' Cancelling clears the old status instead of leaving it.
		Assert.Equal("", form.Controls("txtFileName").Text)
	End Sub

	<Fact>
	Public Sub LockedDeckShowsMessageAndError()
		Dim deck As String = WriteDeck("Quantity,Card Name", "1,Sol Ring")
		Using lock As New IO.FileStream(deck, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None)
			Dim message As Timer = AnswerDialog(Nothing)
			Assert.Equal(-1, form.loadArray(deck))
			' The timer stops only in its tick, so a disabled timer proves a message box was shown
			' and closed.
			Assert.False(message.Enabled)
		End Using
		Assert.Equal("Error loading file", form.Controls("txtFileName").Text)
	End Sub
End Class
