' The add-in keeps its state in modules (SharedVars), so the tests run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
