' The program's windows share one UI thread and one database, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
