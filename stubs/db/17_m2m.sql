-- Stand-in for Made2Manage's FoxPro tables that RKbaseCommon.FoxProHelper reaches (the setting M2M names the
-- database; runs point it at this one): stock on hand by part, bin and location (inonhd), and the stock
-- transactions (intran), only the columns the jobs use, character fields with their widths; FoxPro's DATE(y, m, d).
CREATE FUNCTION date(integer, integer, integer) RETURNS date LANGUAGE sql IMMUTABLE AS 'SELECT make_date($1, $2, $3)';
CREATE TABLE inonhd (fpartno varchar(25), fbinno varchar(14), flocation varchar(14), fonhand numeric, PRIMARY KEY (fpartno, fbinno, flocation));
CREATE TABLE intran (fdate timestamp, fpartno varchar(25), fcpartrev varchar(3), ftype varchar(1), fcomment varchar(254), ffrombin varchar(14),
  ffromloc varchar(14), fqty numeric, faccno varchar(25), fcode varchar(10), fcost numeric, ffromexpdt date, ftoexpdt date, ffromjob varchar(20),
  ffromlot varchar(20), finspect varchar(1), flabor numeric, fmatl numeric, fovrhd numeric, ftobin varchar(14), ftojob varchar(20), ftoloc varchar(14),
  ftolot varchar(20), ftoso varchar(10), fctime_ts timestamp, fnnewonhd numeric, fnumber integer);
