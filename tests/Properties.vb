' The tests share one display and one registry, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
