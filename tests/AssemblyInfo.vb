' The tests share one site and one staff's working document, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
