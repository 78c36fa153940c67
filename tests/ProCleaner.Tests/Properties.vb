' The tests share the registry, the Startup folder and one main window: they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
