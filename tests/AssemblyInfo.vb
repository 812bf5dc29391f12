' The UI tests drive the process's windows, so test classes run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
