-- A small menu so that a new kiosk shows something: three categories and the ranking list (the
-- category named 排行榜 shows the best sellers), items with prices, a set meal with two option
-- levels, a tea that asks for its sweetness (Remark AN), a few notes, the kitchen printer codes,
-- and one staff user (001 / 1234). Load after schema.sql.

INSERT INTO MENUTYPE (TypeNo, TypeName) VALUES (1, '主餐'), (2, '飲料'), (3, '套餐'), (9, '排行榜');

INSERT INTO MENUITEM (TypeNo, ItemNo, ItemName, ItemCode, KPType, Price1, Remark) VALUES
  (1, 1, '牛肉麵', 'A01', 'K1', 150, ''),
  (1, 2, '排骨飯', 'A02', 'K1', 120, ''),
  (2, 1, '紅茶', 'B01', 'B1', 30, 'AN'),
  (2, 2, '咖啡', 'B02', 'B1', 50, '');

-- Set meal: ItemType S1, CtrlFlag gives each level's limit (LV1 1, LV2 1). Its choices sit in
-- TypeNo 1101 (S1Set.AUTOSET_TYPE) with the set's name as Remark and their level as CtrlFlag.
INSERT INTO MENUITEM (TypeNo, ItemNo, ItemName, ItemCode, ItemType, KPType, CtrlFlag, Price1) VALUES
  (3, 1, '套餐A', 'S01', 'S1', 'K1', '1/1', 160);
INSERT INTO MENUITEM (TypeNo, ItemNo, ItemName, ItemCode, KPType, CtrlFlag, Remark) VALUES
  (1101, 1, '牛肉麵', 'A01', 'K1', 'LV1', '套餐A'),
  (1101, 2, '排骨飯', 'A02', 'K1', 'LV1', '套餐A'),
  (1101, 7, '紅茶', 'B01', 'B1', 'LV2', '套餐A'),
  (1101, 8, '咖啡', 'B02', 'B1', 'LV2', '套餐A');

-- Notes by category; a number in Remark is the note's surcharge.
INSERT INTO MENUNOTE (TypeNo, ListNo, ItemNote, Remark) VALUES
  (1, 1, '加辣', ''), (1, 2, '不要蔥', ''), (1, 3, '加麵', '20'),
  (2, 1, '全糖', ''), (2, 2, '半糖', ''), (2, 3, '無糖', '');

INSERT INTO xxCode (CodeType, Code, Dscp) VALUES ('KPTYPE', 'K1', '廚房'), ('KPTYPE', 'B1', '吧台');

INSERT INTO xxUSER (UserID, UserName, Password) VALUES ('001', '店長', '1234');
