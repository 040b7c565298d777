' The tests share one device stand-in, one database and the served sites, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
