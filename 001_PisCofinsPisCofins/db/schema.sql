-- ERP tables and views that the program's SQL reads, in their plainest form (SQL Server and the
-- stand-in in stubs/SqlServer both accept it). Columns: only those the queries use.

-- Start and form (issue 2)
CREATE TABLE PRC_GRP_ECON (CD_GRP_ECON INT, NM_GRP_ECON VARCHAR(60), STS_GRP_ECON INT);
CREATE TABLE PRC_FILIAL (CD_EMP INT, CD_FILIAL INT, NM_FILIAL VARCHAR(60), NM_FILIAL_LISTA VARCHAR(60),
    STS_FILIAL INT, ORDEM_LST_FILIAL INT, TP_REGIME_APURAC_PIS_COFINS INT, CGC VARCHAR(18));
CREATE TABLE PRC_GRP_ECON_PRC_FILIAL (CD_GRP_ECON INT, CD_EMP INT, CD_FILIAL INT);
CREATE TABLE GLB_IMPOSTOS (TIPO_IMPOSTO INT, PERC_IMP DECIMAL(9,4));

-- Block 0, frame and block 9 (issue 4)

-- Blocks A and C (issue 5)

-- Blocks D and F (issue 6)

-- Blocks M and 1 (issue 7)
