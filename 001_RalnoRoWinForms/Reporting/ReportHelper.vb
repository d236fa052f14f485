' RalnoRo.Reporting: the framework's report engine.
