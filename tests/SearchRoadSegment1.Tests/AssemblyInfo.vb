' WinForms controls are driven one test at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
