' The engine and the program keep their state in modules and shared fields: run one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
