' The tests share process-wide settings (the machine file, the library's adapter caches), so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
