-- Stand-in for the ERP database objects that the Alrenor, Dravovex and Lorrobex warehouse jobs (issue 13, survey
-- G5 §1) read and the other files lack: exact./dbo. functions and procedures computed from the stand-in tables,
-- and the columns those jobs use.

-- A component's attribute: its value (as stored) and the description of that value (the value set's entry, by
-- the row's ValueID or else by the attribute and value).
CREATE OR REPLACE FUNCTION exact.fCompAttrValue(p_comp text, p_attr text) RETURNS citext LANGUAGE sql STABLE AS $$
  SELECT a.Value FROM ComponentAttr a WHERE a.ComponentID = p_comp AND a.AttrID = p_attr ORDER BY a.ID LIMIT 1 $$;
CREATE OR REPLACE FUNCTION exact.fCompAttrDescription(p_comp text, p_attr text) RETURNS citext LANGUAGE sql STABLE AS $$
  SELECT coalesce((SELECT v.Description FROM AttrValueSetValues v WHERE v.ID = a.ValueID),
                  (SELECT v.Description FROM AttrValueSetValues v WHERE v.AttrID = a.AttrID AND v.Value = a.Value ORDER BY v.ID LIMIT 1))
  FROM ComponentAttr a WHERE a.ComponentID = p_comp AND a.AttrID = p_attr ORDER BY a.ID LIMIT 1 $$;

-- vComponentWithAttributes: the columns of 28_erp_views.sql, then the component's product category, catalogue
-- prefix, minimum stock and label text, and the attributes the reports read (X_Value: the value, X_Description
-- and X_ValueDescription: its description; bare NET_WEIGHT, LENGTH, MACS, PACK_QTY: the value).
ALTER TABLE Component ADD COLUMN IF NOT EXISTS LabelDescription citext;
CREATE OR REPLACE VIEW vComponentWithAttributes AS
  SELECT c.ID, c.Name, c.Description, c.Code, c.Type, c.Status, c.FolderID, c.ClassID, c.UnitCode,
         pc.Code AS ProductCategoryCode,
         exact.fCompAttrValue(c.ID, 'NET_WEIGHT') AS NET_WEIGHT,
         exact.fCompAttrValue(c.ID, 'LENGTH') AS LENGTH,
         exact.fCompAttrValue(c.ID, 'MACS') AS MACS,
         pc.ID AS ProductCategoryID, 'Comp'::citext AS EntityType, c.Name_Pref, c.MinStoreQty, c.LabelDescription,
         exact.fCompAttrValue(c.ID, 'PACK_QTY') AS PACK_QTY,
         exact.fCompAttrValue(c.ID, 'ABB') AS ABB_Value,
         exact.fCompAttrValue(c.ID, 'COVER') AS COVER_Value, exact.fCompAttrDescription(c.ID, 'COVER') AS COVER_Description,
         exact.fCompAttrValue(c.ID, 'COLOR') AS COLOR_Value, exact.fCompAttrDescription(c.ID, 'COLOR') AS COLOR_Description,
         exact.fCompAttrDescription(c.ID, 'FOIL_TYPE') AS FOIL_TYPE_Description,
         exact.fCompAttrDescription(c.ID, 'PROT_FOIL') AS PROT_FOIL_Description,
         exact.fCompAttrValue(c.ID, 'PROF_TYPE') AS PROF_TYPE_Value,
         exact.fCompAttrDescription(c.ID, 'PROF_TYPE') AS PROF_TYPE_ValueDescription,
         exact.fCompAttrValue(c.ID, 'LC_PRODUCT') AS LC_PRODUCT_Value, exact.fCompAttrDescription(c.ID, 'LC_PRODUCT') AS LC_PRODUCT_Description,
         exact.fCompAttrValue(c.ID, 'LC_PACK') AS LC_PACK_Value, exact.fCompAttrDescription(c.ID, 'LC_PACK') AS LC_PACK_Description,
         exact.fCompAttrValue(c.ID, 'LC_YEAR') AS LC_YEAR_Value, exact.fCompAttrDescription(c.ID, 'LC_YEAR') AS LC_YEAR_Description,
         exact.fCompAttrValue(c.ID, 'NET_WEIGHT') AS NET_WEIGHT_Value,
         exact.fCompAttrValue(c.ID, 'LOT_CODE') AS LOT_CODE_Value
  FROM Component c
  LEFT JOIN ComponentFolder f ON f.ID = c.FolderID
  LEFT JOIN ProductCategory pc ON pc.ID = f.ProductCategoryID;

-- exact.UpdateOneCompCodeAndDescr @ID, @NamePref, @DescrPref, @DescrEngPref, @Type, @CodeSep, @DescrSep: sets one
-- component's prefixes and type and composes its code (Name: the prefix, then the values of the attributes that
-- go into the code, in their order, each after CodeSep) and its descriptions (the description prefixes, then the
-- descriptions (else values) of its valued attributes, each after DescrSep).
CREATE OR REPLACE FUNCTION exact.UpdateOneCompCodeAndDescr(p_id text, p_name_pref text, p_descr_pref text, p_descr_eng_pref text,
  p_type integer, p_code_sep text, p_descr_sep text) RETURNS void LANGUAGE sql AS $$
  UPDATE Component c SET Name_Pref = p_name_pref, Description_Pref = p_descr_pref, DescriptionEng_Pref = p_descr_eng_pref,
    Type = coalesce(p_type, c.Type),
    Name = coalesce(p_name_pref, '') || coalesce((SELECT string_agg(p_code_sep || a.Value, '' ORDER BY a.Serial, a.ID)
      FROM ComponentAttr a WHERE a.ComponentID = c.ID AND coalesce(a.IncludeInCode, 0) = 1 AND coalesce(a.Value, '') <> ''), ''),
    Description = coalesce(p_descr_pref, '') || coalesce((SELECT string_agg(p_descr_sep || coalesce(v.Description, a.Value), '' ORDER BY a.Serial, a.ID)
      FROM ComponentAttr a LEFT JOIN AttrValueSetValues v ON v.ID = a.ValueID
      WHERE a.ComponentID = c.ID AND coalesce(a.Value, '') <> ''), ''),
    DescriptionEng = coalesce(p_descr_eng_pref, '') || coalesce((SELECT string_agg(p_descr_sep || coalesce(v.DescriptionEng, a.Value), '' ORDER BY a.Serial, a.ID)
      FROM ComponentAttr a LEFT JOIN AttrValueSetValues v ON v.ID = a.ValueID
      WHERE a.ComponentID = c.ID AND coalesce(a.Value, '') <> ''), '')
  WHERE c.ID = p_id $$;
