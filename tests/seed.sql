-- The POS rows each test starts from. Groups 1 and 2 are left out by the page, group 5 is deleted
-- and group 6 has no departments. In the period October-November 2026, product 100 (the one that
-- counts customers) sold 100 and the sales came to 20000; transaction 3 lies outside it.
DELETE FROM productgroup; DELETE FROM productdept; DELETE FROM products; DELETE FROM ordertransaction;
DELETE FROM orderdetail; DELETE FROM orderdiscountdetail; DELETE FROM pcomponentgroup; DELETE FROM productcomponent;
DELETE FROM materials; DELETE FROM unitsmall; DELETE FROM unitlarge; DELETE FROM unitratio;
DELETE FROM Zenvovex_ConfigEstimateDate; DELETE FROM Zenvovex_ProductSetting; DELETE FROM Zenvovex_forecast;
DELETE FROM Zenvovex_EstimatePurchase; DELETE FROM Zenvovex_EstimatePurchaseByUnitSetting;
INSERT INTO productgroup VALUES(1,'G1','ชุด',1,0),(2,'G2','อื่นๆ',1,0),(3,'F','อาหาร',1,0),(4,'D','เครื่องดื่ม',1,0),(5,'X','เลิกขาย',1,1),(6,'E','ว่าง',1,0);
INSERT INTO productdept VALUES(10,3,'F1','ต้ม',0),(11,3,'F2','ผัด',0),(13,3,'F3','เลิก',1),(20,4,'D1','ร้อน',0),(12,1,'S1','ชุด',0);
INSERT INTO products VALUES(100,10,'A01','ต้มยำ',0,0),(101,11,'A02','ผัดไทย',0,0),(102,20,'B01','ชาเย็น',0,0),(103,10,'A03','เลิกขาย',0,1),(104,12,'S01','ชุดเล็ก',0,0),(105,10,'A04','แกงจืด',0,0);
INSERT INTO ordertransaction VALUES(1,1,'2026-10-05',2),(2,1,'2026-11-10',2),(3,1,'2026-12-01',2);
INSERT INTO orderdetail VALUES(1,1,1,100,60),(2,1,1,101,30),(1,2,1,100,40),(2,2,1,102,10),(1,3,1,100,500);
INSERT INTO orderdiscountdetail VALUES(1,1,1,10000),(2,1,1,3000),(1,2,1,6000),(2,2,1,1000),(1,3,1,99999);
INSERT INTO Zenvovex_ProductSetting VALUES(10,100);
INSERT INTO pcomponentgroup VALUES(1,100),(1,101),(1,102);
INSERT INTO productcomponent VALUES(1,100,501,1.5,1),(1,100,502,9,2),(1,101,500,0.25,1),(1,102,500,0.1,1);
INSERT INTO materials VALUES(500,1,0),(501,2,0),(502,1,0);
INSERT INTO unitsmall VALUES(1),(2);
INSERT INTO unitlarge VALUES(1,'แพ็ค'),(2,'ลัง');
INSERT INTO unitratio VALUES(1,1,12,0),(1,2,24,0);
