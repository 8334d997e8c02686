-- The ERP's component catalogue (only the columns the jobs use).
CREATE TABLE Component (
  ID citext PRIMARY KEY,
  Name citext,
  Description citext,
  Type integer,
  FolderID integer
);
