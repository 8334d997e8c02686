-- Stand-in for Made2Manage's FoxPro tables that RKbaseCommon.FoxProHelper reaches (the setting M2M names the
-- database; runs point it at this one): stock on hand by part, bin and location (inonhd), and the stock
-- transactions (intran), only the columns the jobs use; FoxPro's DATE(y, m, d).
CREATE FUNCTION date(integer, integer, integer) RETURNS date LANGUAGE sql IMMUTABLE AS 'SELECT make_date($1, $2, $3)';
CREATE TABLE inonhd (fpartno citext, fbinno citext, flocation citext, fonhand numeric, PRIMARY KEY (fpartno, fbinno, flocation));
CREATE TABLE intran (fdate timestamp, fpartno citext, fcpartrev citext, ftype citext, fcomment citext, ffrombin citext,
  ffromloc citext, fqty numeric, faccno citext, fcode citext, fcost numeric, ffromexpdt date, ftoexpdt date, ffromjob citext,
  ffromlot citext, finspect citext, flabor numeric, fmatl numeric, fovrhd numeric, ftobin citext, ftojob citext, ftoloc citext,
  ftolot citext, ftoso citext, fctime_ts timestamp, fnnewonhd numeric, fnumber integer);
