Imports Xunit

' The reader simulators listen on fixed ports and the program's forms share one database: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
