' The tests share the program's module lists, My.Settings and one database: they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
