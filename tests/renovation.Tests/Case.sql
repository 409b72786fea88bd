-- Rows for the tests, on a database made from src/Build.sql.
INSERT INTO BLDCODE VALUES ('ZON','220','','','新北市板橋區'), ('ZON','103','','','臺北市舊名'), ('ZON','103','','','臺北市大同區'),
  ('WORD','A','','','北市'), ('WORD','K','','','新北'), ('STC','A','01','','地上一層'), ('STC','C','','','屋頂突出物'),
  ('SEC','220','0123','','文化段'), ('SEC','103','0123','','大同段'), ('KIN','B1','','I80','商業類B-1'), ('KIN','B1','','I40','B-1娛樂場所'),
  ('KIN','D2','','I80','文教類D-2'), ('KIN','D2','','I40','D-2文教設施'), ('STU','1','','I40','鋼筋混凝土造'), ('STU','2','','I40','鋼骨造');

INSERT INTO BMSBLD (INDEX_KEY, LICENSE_DESC, APPL_NAME, APPL_ZIP, COM_NAME, COM_ZIP, COM_ID_WORD, COM_ID_AREA, COM_ID_NO,
  COM_ID_NO1, COM_BLD_NO, COM_TEC_NO, BUILD_ZIP, BUILD_REG_WORD, BUILD_REG_CLAS, BUILD_REG_NO, BUILD_REG_PRI, BUILD_BLD_NO,
  BUILD_TEC_NO, ARC_ZIP, CLSRAN, TECEDT, APPL_ZIP_2) VALUES
  ('K1', '室內裝修', '王大明', '220', '大明室內裝修公司', '103', 'A', 'B', '123', '', '', '', '220', 'K', '1', '456', '7', '', 'T9', '220', '2', '1071228', ''),
  ('K2', '室內裝修', '林小華', '103', '小華工程行', '220', 'A', 'C', '1234567', '2', '', 'T5', '103', 'K', '4', '456', '', '', '', '103', '3', '', ''),
  ('K3', '室內裝修', '張三', '', '', '', 'A', 'B', '1', '', '88', '', '', 'K', '2', '1', '', '55', '', '', '1', '', ''),
  ('K4', '室內裝修', '李四', '', '', '', 'K', '', '9', '', '', '', '', 'K', '9', '9', '', '', '', '', '9', '', ''),
  ('K5', '室內裝修', '趙六', '220''', '', '103', '', '', '', '', '', '', '', '', '', '', '', '', '', '', '1', '', '');

INSERT INTO BMSBLDD VALUES ('K1', 2, 'C', '5', '5', '屋頂', '機房'), ('K1', 1, 'A01', '10', '12', '一樓', '辦公室');
INSERT INTO BMSBLD_BLK VALUES ('K1', 1, 'A01', '隔間牆', '乙', '一樓', '2', '座');

INSERT INTO BMSP01 (INDEX_KEY, PERSON_SEQ, CNAME, IDENTIFY_NO, TEL_NO,
  O_ADDRADR, O_ADDRAD1, O_ADDRAD2, O_ADDRAD3, O_ADDRAD5, O_ADDRAD6_1, O_ADDRAD7, O_ADDRAD9,
  H_ADDRADR, H_ADDRAD1, H_ADDRAD4, H_ADDRAD7, H_ADDRAD7_1, H_ADDRAD8,
  ADDRADR, ADDRAD1, ADDRAD4, ADDRAD5, ADDRAD6, ADDRAD6_1, ADDRAD8) VALUES
  ('K1', 1, '陳小明', 'A123456789', '02-1234', '220', '文化路', '一段', '5', '12', '1', '3', '不印',
   '103', '民生路', '7', 'B2', '1', '5', '220', '中山路', '7弄', '5', '6', '', '附1');
INSERT INTO BMSP02 VALUES ('K1', 1, '大明建築師事務所', '林建築師', 'A', 'B', '12', '', '02-5678', '220', '文化路9號'),
  ('K2', 1, '小華建築師事務所', '黃建築師', 'K', 'C', '34', '5', '03-1111', '103', '民生路1號');
INSERT INTO BMSLAN VALUES ('K1', 1, '220', '0123', '100', ''), ('K2', 1, '103', '0123', '200', '5');
INSERT INTO BMSBASE (INDEX_KEY, USE_CATEGORY_CODE1, USE_CATEGORY_CODE2, USE_CATEGORY_CODE3, LICENSE_USE, LICENSE_OLD,
  BUILDING_KIND1, BUILDING_KIND2, BUILDING_KIND3, BASE_AREA_ARC, BASE_AREA_SHRINK, BASE_AREA_OTHER, BASE_AREA_TOTAL,
  UP_FLOOR_NO, DN_FLOOR_NO, CHWANG_NO, BUILDING_NO, TOT_HOUSE_NO, PRICE, PUBLIC_CODE) VALUES
  ('K1', 'B1', '', 'D2', '商業', '住宅', '1', '', '2', '100', '10', '5', '115', '5', '1', '1', '2', '20', '3000000', 'Y'),
  ('K2', 'D2', '', '', '', '', '', '', '', '', '', '', '', '', '', '', '', '', '', 'y');
INSERT INTO BMSSTAIR (INDEX_KEY, PERSON_SEQ, STORY_CODE, STORY_CODE_OLD, STORY_CODE_TEAR, STORY_AREA, STORY_HEIGHT,
  STORY_AREA_OLD, STORY_HEIGHT_OLD, STORY_AREA_TEAR, STORY_HEIGHT_TEAR, USAGE_CODE1, USAGE_CODE2, USAGE_CODE1_DESC,
  USAGE_CODE2_DESC, USAGE_CODE1_OLD, USAGE_CODE1_DESC_OLD, USAGE_CODE1_T, USAGE_CODE2_T) VALUES
  ('K1', 1, 'A01', 'A01', 'C', 10.004, 3.125, 8, NULL, 12.5, 3.5, 'B100', 'D1001', '餐廳', '教室', 'H200', '住宅', 'B-1', 'D-1'),
  ('K1', 2, 'C', '', '', 10.004, NULL, NULL, NULL, NULL, NULL, '', '', '', '', '', '', '', '');
INSERT INTO BMSMEMO VALUES ('K1', 1, '第一則備註'), ('K1', 2, '第二則備註');
INSERT INTO BMSP03 VALUES ('K1', 1, '張技師', '張技師事務所');
INSERT INTO BMSP04 VALUES ('K1', 1, '李老闆', '李記裝修公司');
