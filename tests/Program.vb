' The test program's entry point, in place of the one that xunit generates. xunit queues an exit watchdog on the
' thread pool as its runner returns; Mono crashes when its shutdown aborts that thread in the middle of a call, so
' the program gives the watchdog a moment to reach its wait before it ends.
Module Program
	Function Main(args As String()) As Integer
		Dim failed As Integer = Xunit.Runner.InProc.SystemConsole.ConsoleRunner.Run(args).GetAwaiter().GetResult()
		Threading.Thread.Sleep(500)
		Return failed
	End Function
End Module
