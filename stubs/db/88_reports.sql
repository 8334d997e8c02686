-- Work calendar shifts and pauses read by TelrariaCommon.GetWorkTime/WorkUnitsStatsReport.
CREATE TABLE IF NOT EXISTS WorkCalendar ();
ALTER TABLE WorkCalendar
  ADD COLUMN IF NOT EXISTS Shifts integer,
  ADD COLUMN IF NOT EXISTS StartHour1 timestamp, ADD COLUMN IF NOT EXISTS EndHour1 timestamp,
  ADD COLUMN IF NOT EXISTS StartHour2 timestamp, ADD COLUMN IF NOT EXISTS EndHour2 timestamp,
  ADD COLUMN IF NOT EXISTS StartHour3 timestamp, ADD COLUMN IF NOT EXISTS EndHour3 timestamp,
  ADD COLUMN IF NOT EXISTS Pause1Start timestamp, ADD COLUMN IF NOT EXISTS Pause1Length numeric,
  ADD COLUMN IF NOT EXISTS Pause2Start timestamp, ADD COLUMN IF NOT EXISTS Pause2Length numeric,
  ADD COLUMN IF NOT EXISTS Pause3Start timestamp, ADD COLUMN IF NOT EXISTS Pause3Length numeric,
  ADD COLUMN IF NOT EXISTS Pause4Start timestamp, ADD COLUMN IF NOT EXISTS Pause4Length numeric,
  ADD COLUMN IF NOT EXISTS Pause5Start timestamp, ADD COLUMN IF NOT EXISTS Pause5Length numeric,
  ADD COLUMN IF NOT EXISTS Pause6Start timestamp, ADD COLUMN IF NOT EXISTS Pause6Length numeric;
