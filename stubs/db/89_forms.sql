-- The screens of issue 16 (tests/FormsTests.2.vb): what SQL Server does for them that PostgreSQL lacks.

-- SQL Server stores an integer given for a bit column (the SQL helper passes a Boolean as 1/0): integer to
-- boolean is an assignment cast here (EmployeeRights' flags are boolean, as frmEmployeeRights binds them).
UPDATE pg_cast SET castcontext = 'a' WHERE castsource = 'integer'::regtype AND casttarget = 'boolean'::regtype;
