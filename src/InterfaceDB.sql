-- The interface database's tables, with the columns that CostForm.vb reads.
CREATE TABLE tblContracts (UtilityRef TEXT, BlockName TEXT, PortName TEXT, ContractType TEXT, Disabled INTEGER, NumTiers INTEGER, BuyOrSell INTEGER, UseForecast INTEGER, DoPeak INTEGER, Forecast FLOAT, UsedToDate FLOAT, PeakPrice FLOAT, OldPeak FLOAT);
CREATE TABLE Tiers (UtilityRef TEXT, TierID TEXT, Priority INTEGER, TimeDependant INTEGER, ByTotal INTEGER, VariableCost FLOAT, FixedCost FLOAT, MinRate FLOAT, MaxRate FLOAT, MinUsage FLOAT, MaxUsage FLOAT);
CREATE TABLE OptInput (BlockName TEXT, PortName TEXT, TimePeriod INTEGER, Min FLOAT);
