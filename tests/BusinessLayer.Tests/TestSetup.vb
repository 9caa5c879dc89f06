' The tests share one database and the library's config, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
