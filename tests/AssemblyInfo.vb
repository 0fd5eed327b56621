' The program keeps its state in modules (TSK, BDT, CFG ...): tests run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
