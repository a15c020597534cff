' The program keeps its state in modules, so tests must not run in parallel.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
