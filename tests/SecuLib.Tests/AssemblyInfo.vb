Imports Xunit

' WinForms under Mono crashes when tests run in parallel.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
